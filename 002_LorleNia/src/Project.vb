Imports System.Data.SqlClient
Imports System.IO
Imports System.Web

''' <summary>
''' Maps one project row onto properties and provides shared helpers that read, total, search, copy
''' and delete projects in SQL Server. Insert_project and Update_project push only the properties
''' that hold a value into the project table, through the adapter, data set and command builder kept
''' in the private fields. The shared methods work on their own: some open a connection from
''' SQLNative, others use the session object under "cnGlobal" through gf_ExecuteQuery,
''' gf_ExecuteQueryScalar and gf_GetDataTable2. gf_DuplicateProject copies a project and its child
''' rows, keeping source ids in pref_* columns so that later UPDATEs can relink parents and
''' cross-table references before those columns are reset. gf_DeleteAllProjectDetails only checks
''' for billing history and records the id in the session, while gf_DeleteAllProject does the actual
''' removal and then sweeps orphaned records.
''' </summary>
Public Class Project
    ''' <summary>
    ''' Adapter, data set and command builder shared by Insert_project and Update_project. Each call
    ''' replaces all three, so the builder always derives its INSERT or UPDATE from the SELECT of
    ''' the latest call, and a second call discards the state of the first.
    ''' </summary>
    Private _ds_project As DataSet
    Private _da_project As SqlClient.SqlDataAdapter
    Private _cmdBuilder As SqlClient.SqlCommandBuilder

    ''' <summary>
    ''' Each property mirrors the project column of the same name. Insert_project and Update_project
    ''' treat a value as unset, and leave its column alone, when a String or nullable property is
    ''' Nothing, a Guid equals Guid.Empty, or a DateTime equals DateTime.MinValue. Comparing a Guid
    ''' or DateTime with Nothing tests against exactly those default values.
    ''' </summary>
    Public Property project_name As String
    Public Property project_leader_id As Guid
    Public Property contact_id As Guid
    Public Property status As String
    Public Property project_number As String
    Public Property project_id As Guid
    Public Property ol_client_id As Short?
    Public Property color As String
    Public Property create_date As DateTime
    Public Property modify_date As DateTime
    Public Property flag_internal As Short?
    Public Property originator_id As Guid
    Public Property principle_id As Guid
    Public Property flag_published As Short?
    Public Property flag_rfp As Short?
    Public Property flag_selected_project As Short?
    Public Property flag_slip_approval As Short?
    Public Property sequence_nr As Short?
    Public Property clc_category As String
    Public Property flag_billable As Short?
    Public Property created_by_id As Guid
    Public Property modified_by_id As Guid
    Public Property project_type_id As Guid
    Public Property clc_contact_name As String
    Public Property clc_project_leader_name As String
    Public Property clc_project_type_name As String
    Public Property clc_project_principle_name As String
    Public Property clc_project_name_full As String
    Public Property flag_use_tasks_for_time As Short?
    Public Property flag_inherit_job_code_phases As Short?
    Public Property flag_set_budget_by_percent As String
    Public Property user_total_budget_fees As Double?
    Public Property flag_set_rate As Short?
    Public Property folder As String
    Public Property clc_slip_status_icon As String
    Public Property flag_slips_unbilled As Short?
    Public Property flag_slips_unapproved As Short?
    Public Property flag_slips_onhold As Short?
    Public Property clc_inv_mthd As String
    Public Property flag_slips_incomplete As Short?
    Public Property quickview_type As String
    Public Property quickview_services As String
    Public Property department As String
    Public Property project_type_display As String
    Public Property clc_code_t_act_fees As Double?
    Public Property clc_code_t_act_hrs As Double?
    Public Property clc_code_t_act_fees_add As Double?
    Public Property clc_code_t_act_hrs_add As Double?
    Public Property clc_code_t_act_prcntg As Double?
    Public Property clc_code_t_act_prcntg_add As Double?
    Public Property clc_code_t_act_rate As Double?
    Public Property clc_code_tot_act_rate_add As Double?
    Public Property clc_code_t_bgt_fees_fix As Double?
    Public Property clc_code_t_bdgt_hrs As Double?
    Public Property clc_code_t_bdgt_fees_fix_add As Double?
    Public Property clc_code_t_bdgt_hrs_add As Double?
    Public Property clc_code_t_bgt_rate As Double?
    Public Property clc_code_t_bdgt_rate_add As Double?
    Public Property clc_code_t_inv_fees As Double?
    Public Property clc_code_t_inv_hrs As Double?
    Public Property clc_code_t_inv_fees_add As Double?
    Public Property clc_code_t_inv_hrs_add As Double?
    Public Property clc_code_t_inv_prcnt As Double?
    Public Property clc_code_t_inv_prcnt_add As Double?
    Public Property clc_code_t_inv_remng As Double?
    Public Property clc_code_t_inv_remng_add As Double?
    Public Property clc_flag_draft_invoice_exists As Short?
    Public Property clc_inv_t_bill_fees As Double?
    Public Property clc_inv_t_bill_prcnt As Double?
    Public Property clc_phase_t_act_fees As Double?
    Public Property clc_phase_t_act_hrs As Double?
    Public Property clc_phase_t_act_prcnt As Double?
    Public Property clc_phase_t_act_rate As Double?
    Public Property clc_t_prcnt_phase_compl As Double?
    Public Property clc_phase_t_bgt_fees_fix As Double?
    Public Property clc_phase_t_bgt_fees_hrly As Double?
    Public Property clc_phase_t_bgt_fees_t As Double?
    Public Property clc_phase_t_bgt_hrs As Double?
    Public Property clc_phase_t_bgt_prcnt As Double?
    Public Property clc_phase_t_bdgt_rate As Double?
    Public Property clc_phase_t_inv_fees_fix As Double?
    Public Property clc_phase_t_inv_fees_hrly As Double?
    Public Property clc_phase_t_inv_fees_remng As Double?
    Public Property clc_phase_t_inv_fees_remng_fix As Double?
    Public Property clc_phase_t_inv_fees_t As Double?
    Public Property clc_phase_t_inv_prcnt As Double?
    Public Property clc_project_retainer_balance As Double?
    Public Property clc_t_cost As Double?
    Public Property clc_t_invoiced As Double?
    Public Property clc_t_net As Double?
    Public Property clc_t_profit_accrued As Double?
    Public Property clc_t_profit_cash As Double?
    Public Property clc_t_profitability As Double?
    Public Property clc_last_inv_amnt As Double?
    ''' <summary>
    ''' Unlike the other clc_ totals this is a plain DateTime, not a nullable one, so "no value" can
    ''' only be expressed as DateTime.MinValue, which Insert_project and Update_project then skip.
    ''' </summary>
    Public Property clc_last_inv_date As DateTime
    Public Property clc_t_paid As Double?
    Public Property clc_t_project_balance As Double?
    Public Property clc_phase_t_act_fees_cap As Double?
    Public Property clc_phase_t_act_hrs_cap As Double?
    Public Property clc_phase_t_act_prcnt_cap As Double?
    Public Property clc_phase_t_act_rate_cap As Double?
    Public Property qb_job_name As String
    Public Property project_folder_path As String
    Public Property clc_phase_t_bdgt_prcnt_fix As Double?
    Public Property clc_t_credit As Double?
    Public Property clc_phase_t_act_prcnt_t As Double?
    Public Property clc_phase_t_act_hrs_t As Double?
    Public Property clc_phase_t_act_rate_t As Double?
    Public Property clc_phase_t_act_fees_t As Double?
    Public Property clc_phase_t_exps As Double?
    Public Property qblinkid As String
    Public Property clc_phase_t_inv_prcnt_fix As Double?
    Public Property invoice_output As Short?
    Public Property flag_use_estimated_progress As Short?
    Public Property invoiceCollecton As List(Of Invoice)

    ''' <summary>
    ''' Opens a connection of its own and passes it to the overload that takes a connection. The
    ''' DataTable is filled before the Using block disposes the connection, so the caller receives
    ''' detached data and owns nothing that needs closing.
    ''' </summary>
    Public Shared Function gf_GetProjectColumnValue(ByVal selectcolumnlist As List(Of String),
                                             ByVal projectid As Guid, ByVal olclientID As Short,
                                             ByVal contactid As Guid?) As DataTable
        Try
            Using conn As New SqlClient.SqlConnection(New SQLNative().ConnectionString)
                If conn.State <> ConnectionState.Open Then conn.Open()
                Return Project.gf_GetProjectColumnValue(selectcolumnlist, projectid, olclientID, contactid, conn)
            End Using
        Catch ex As SqlException
            Throw ex
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Lists one row per project of a contact within a client, leaving out projects whose status is
    ''' 'Template', each with two computed balances. A non-empty pProjId narrows the list to that
    ''' one project. pProjId must be empty or a GUID string: it goes through Guid.Parse, and a
    ''' FormatException from that call is rethrown to the caller.
    ''' </summary>
    Public Shared Function gf_GetClientProjects(ByVal clientid As Guid, ByVal olclientID As Short, Optional ByVal pProjId As String = "") As DataTable
        Try
            Using conn As New SqlClient.SqlConnection(New SQLNative().ConnectionString)
                If conn.State <> ConnectionState.Open Then conn.Open()

                Dim cmd As SqlClient.SqlCommand = conn.CreateCommand()

                ' The invoice figure comes from a subquery that is already summed per project over
                ' finalized invoices, so MAX just picks that single value even though the
                ' transaction join repeats it on every item row. Example: finalized invoices of
                ' 1000 and 500 give 1500; a payment of 600 and a refund of 100 count as 600 - 100
                ' = 500, so clc_t_project_balance is 1500 - 500 = 1000. GROUP BY then folds the
                ' joined item rows back to one row per project.
                With cmd
                    ' Retainer balance: the first WHEN that matches decides each item's sign.
                    ' Items paid into the retainer, or paid from it with flag 2 or 3, add their
                    ' amount; items paid from it with flag 1, or refunded from it, subtract it.
                    ' Every other item counts 0, and a project with no transaction items at all
                    ' still gets 0 through isnull.
                    .CommandText = " Select P.project_id ,MAX(P.project_number) AS project_number,MAX(P.project_name)  AS project_name,max(status) as status,isnull(SUM( " +
                                    "CASE " +
                                    "WHEN TT.flag_payment_to_retainer =1 THEN TI.amount    " +
                                    "WHEN TT.flag_payment_to_retainer =1 THEN TI.amount  " +
                                    "WHEN TT.flag_payment_from_retainer = 3 OR TT.flag_payment_from_retainer = 2 THEN TI.amount " +
                                    " WHEN TT.flag_payment_from_retainer =1  then (TI.amount*-1) " +
                                    "WHEN TT.flag_refund_retainer=1 then  (TI.amount*-1) " +
                                    "ELSE 0 END ) ,0) as clc_project_retainer_balance,   " +
                                    "isnull( max(  I.invoice_amount),0) - " +
                                    "isnull(SUM ( " +
                                    " CASE " +
                                    " WHEN  UPPER(TI.trans_type) = 'PAYMENT'    " +
                                    " THEN  TI.amount  " +
                                    "WHEN UPPER(TI.trans_type) = 'OVERPAYMENT' " +
                                    "THEN  TI.amount  " +
                                    "WHEN  UPPER(TI.trans_type) = 'CREDIT' " +
                                    "THEN  TI.amount  " +
                                    " WHEN  UPPER(TI.trans_type) = 'REFUND' " +
                                    "THEN  TI.amount * -1  " +
                                    "WHEN  UPPER(TI.trans_type) = 'RETAINER' AND " +
                                    " TT.flag_payment_from_retainer = 1  AND " +
                                    "( TI.flag_retainer_refund IS NULL OR " +
                                    " TI.flag_retainer_refund = 0) " +
                                    "THEN  TI.amount  " +
                                    "ELSE 0  " +
                                    "END ) ,0)  as clc_t_project_balance " +
                                    "     From   project P Left Join  (SELECT SUM(I1.invoice_amount) as invoice_amount ,Project_ID " +
                                    " From Invoice I1 " +
                                    " WHERE flag_finalized =1 " +
                                    "Group By Project_ID) I ON I.project_id=P.project_id   " +
                                    " LEFT JOIN (transaction_table  TT  INNER JOIN transaction_items TI ON TT.trans_id=TI.trans_id ) " +
                                    " ON TI.project_id=P.project_id   " +
                                    " WHERE  p.ol_client_id = @ol_client_id AND   p.contact_id = @contact_id AND p.status != 'Template' "
                    ' The filter and its parameter are both guarded by the same test on pProjId,
                    ' so the SQL never refers to @project_id without a value being supplied for
                    ' it.
                    If (pProjId <> String.Empty) Then
                        .CommandText &= "AND p.project_id = @project_id "
                    End If
                    ' GROUP BY and ORDER BY have to come after every WHERE fragment, so any
                    ' further filter must be appended before this point.
                    .CommandText += " Group By P.Project_ID ,p.project_number ,p.project_name"
                    .CommandText += " order by p.project_number ,p.project_name "
                    .CommandType = CommandType.Text
                    .Transaction = Nothing
                    .Parameters.Clear()
                    .Parameters.Add(New SqlClient.SqlParameter("@contact_id", SqlDbType.UniqueIdentifier)).Value = clientid
                    .Parameters.Add(New SqlClient.SqlParameter("@ol_client_id", SqlDbType.Int)).Value = olclientID
                    If (pProjId <> String.Empty) Then
                        .Parameters.Add(New SqlClient.SqlParameter("@project_id", SqlDbType.UniqueIdentifier)).Value = Guid.Parse(pProjId)
                    End If

                End With
                Dim tbl As DataTable = New DataTable("projectdtl")
                Dim da As SqlClient.SqlDataAdapter = New SqlClient.SqlDataAdapter(cmd)
                ' Fill runs the query on the connection that is already open and leaves it open;
                ' the Using block closes it when the method returns.
                da.Fill(tbl)
                Return tbl
            End Using
        Catch ex As SqlException
            Throw ex
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Opens a connection and then delegates to gf_getProjectInfo, which builds its command on a
    ''' connection of its own; the result is the same SELECT * row set for the project id, or an
    ''' empty table for an unknown id.
    ''' </summary>
    Public Shared Function gf_getProjectInfo2(ByVal projectId As Guid) As DataTable
        Try
            Using conn As New SqlClient.SqlConnection(New SQLNative().ConnectionString)
                If conn.State <> ConnectionState.Open Then conn.Open()
                Return gf_getProjectInfo(projectId)
            End Using
        Catch ex As SqlException
            Throw ex
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Returns the projects where the user is an active member, leaving out every status in the
    ''' list (including 'Open'), shaped for a list control. The text column is whatever expression
    ''' textfld names, and value packs the project id, the tasks-for-time flag (0 when NULL) and the
    ''' type display into one string such as '&lt;id&gt; |. 1|.Design'. Note that the first
    ''' separator contains a space and the second does not.
    ''' </summary>
    Public Shared Function gf_getUserProjects(ByVal user_id As Guid, Optional ByVal textfld As String = "project_name", Optional ByVal orderBy As String = "project_Name") As DataTable
        Using conn As New SqlClient.SqlConnection(New SQLNative().ConnectionString)
            If conn.State <> ConnectionState.Open Then conn.Open()

            Dim cmd As SqlClient.SqlCommand = conn.CreateCommand
            With cmd
                ' textfld and orderBy are pasted into the SQL text as they are, so each must be a
                ' column name or expression valid in this query. Because the query uses SELECT
                ' DISTINCT, SQL Server only accepts ORDER BY items that appear in the select list;
                ' the default project_Name does, but other choices must also be selected.
                .CommandText = "SELECT distinct project_Name,Project_number, " +
                                textfld + " AS text, CONVERT(VARCHAR(100), project.project_id) + ' |. ' +" +
                                " CONVERT(VARCHAR(5), ISNULL(flag_use_tasks_for_time, 0))+ '|.'+ isnull(project_type_display,'') AS value" +
                                " From Project INNER JOIN Project_Member ON Project.Project_ID=Project_Member.Project_ID " +
                                " WHERE  project.status not in( 'Inactive', 'Cancelled', 'Completed','Awarded','Awarded to Competitor','Template','Open')" +
                                " and Project_Member.user_id= @user_id " +
                                " and project_member.flag_active=1 " +
                                " order by " & orderBy

                .CommandType = CommandType.Text
                .Transaction = Nothing
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@user_id", SqlDbType.UniqueIdentifier)).Value = user_id
            End With

            Dim tbl As New DataTable("user_projects")
            Dim da As New SqlClient.SqlDataAdapter(cmd)
            da.Fill(tbl)
            Return tbl

        End Using
    End Function
    ''' <summary>
    ''' Looks up the contact_id of a project given as text. Single quotes are doubled before the id
    ''' goes into the string literal. Any exception while building, running or converting the lookup
    ''' yields the string form of Guid.Empty instead of an error.
    ''' </summary>
    Public Shared Function gf_GetProjClientId(ByVal pProjId As String) As String
        Try
            Dim sql As String = "SELECT contact_id FROM project WHERE project_id ='" & Replace(pProjId, "'", "''") & "'"

            sql = gf_ExecuteQueryScalar(sql, HttpContext.Current.Session("cnGlobal"))
            Return sql.ToString()
        Catch ex As Exception
            Return Guid.Empty.ToString()
        End Try
    End Function
    ''' <summary>
    ''' Returns the contact id only when that contact is marked as the default contact of the
    ''' document; both arguments have their quotes doubled before being placed in literals. On any
    ''' exception it returns the string form of Guid.Empty.
    ''' </summary>
    Public Shared Function gf_GetDocumentContactId(ByVal pDocId As String, ByVal pContactId As String) As String
        Try
            Dim sql As String = "SELECT contact_id FROM document_contact WHERE document_id ='" & Replace(pDocId, "'", "''") & "' AND contact_id='" & Replace(pContactId, "'", "''") & "' AND is_default_contact=1"

            sql = gf_ExecuteQueryScalar(sql, HttpContext.Current.Session("cnGlobal"))
            Return sql.ToString()
        Catch ex As Exception
            Return Guid.Empty.ToString()
        End Try
    End Function
    ''' <summary>
    ''' Reads every column of one project row. The connection is never opened here;
    ''' SqlDataAdapter.Fill opens a closed connection itself and closes it again afterwards. An
    ''' unknown id yields an empty table that still carries the project schema.
    ''' </summary>
    Public Shared Function gf_getProjectInfo(ByVal projectId As Guid) As DataTable
        Using conn As New SqlClient.SqlConnection(New SQLNative().ConnectionString)
            Dim daProjects As SqlClient.SqlDataAdapter
            Dim cmd As New SqlClient.SqlCommand
            cmd = conn.CreateCommand
            With cmd
                .CommandText = "SELECT  * FROM project WHERE project_id=@project_id"
                .CommandType = CommandType.Text
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@project_id", SqlDbType.UniqueIdentifier)).Value = projectId
            End With
            Dim tblProjects As New DataTable("project")
            daProjects = New SqlClient.SqlDataAdapter(cmd)
            daProjects.Fill(tblProjects)
            Return tblProjects

        End Using

    End Function
    ''' <summary>
    ''' Copies a project and its dependent rows under a new id and number, one statement at a time
    ''' on the session connection and without a transaction, so a failure midway keeps every row
    ''' written so far. Copied child rows keep their source ids in pref_* columns, or in old foreign
    ''' keys, until later UPDATEs remap them, which is why many steps below depend on running in
    ''' this exact order. pIsTemplateDupe makes the copy 'Active' and skips the number advance, the
    ''' session update and the redirect. Any exception returns False.
    ''' </summary>
    Public Shared Function gf_DuplicateProject(ByVal projectId As String, ByVal pNewProjectNumber As String, Optional ByRef pIsTemplateDupe As Boolean = False) As Boolean
        'Copy Project
        Try
            ' Single quotes are doubled once here, so projectId and sqlNewProjectNumber can go
            ' straight into string literals below. pNewProjectNumber itself stays unescaped
            ' because it is compared with the stored next number and incremented later.
            projectId = Replace(projectId, "'", "''")
            Dim sqlNewProjectNumber As String = Replace(pNewProjectNumber, "'", "''")
            Dim sql As String = ""
            Dim oOldProjectNumber As String
            ' The old number is needed later to rewrite folder and file_unc_path on the copies,
            ' where each occurrence of it is replaced by the new number.
            oOldProjectNumber = gf_ExecuteQueryScalar("SELECT Project_Number FROM Project WHERE Project_Id='" & projectId & "';", HttpContext.Current.Session("cnGlobal"))
            'Generate the new project id
            Dim newProjectID As String = System.Guid.NewGuid().ToString()

            ' The new project row takes every column from the source except: the placeholder 'Edit
            ' Project Name' for project_name and clc_project_name_full, the new number and id, the
            ' current time for both dates, the session user as creator and modifier, a folder with
            ' the old number swapped for the new one, a retainer balance of 0 and a NULL qblinkid.
            ' The column list and the SELECT list must stay in the same order and count.
            sql = "INSERT INTO project ("
            sql += " project_name"
            sql += " ,project_leader_id"
            sql += " ,contact_id"
            sql += ",status"
            sql += ",project_number"
            sql += ",project_id"
            sql += ",ol_client_id"
            sql += ",color"
            sql += ",create_date"
            sql += ",modify_date"
            sql += ",flag_internal"
            sql += ",originator_id"
            sql += ",principle_id"
            sql += ",flag_published"
            sql += ",flag_rfp"
            sql += ",flag_selected_project"
            sql += ",flag_slip_approval"
            sql += ",sequence_nr"
            sql += ",clc_category"
            sql += ",flag_billable"
            sql += ",created_by_id"
            sql += ",modified_by_id"
            sql += ",project_type_id"
            sql += ",clc_contact_name"
            sql += ",clc_project_leader_name"
            sql += ",clc_project_type_name"
            sql += ",clc_project_principle_name"
            sql += ",clc_project_name_full"
            sql += ",flag_use_tasks_for_time"
            sql += ",flag_inherit_job_code_phases"
            sql += ",flag_set_budget_by_percent"
            sql += ",user_total_budget_fees"
            sql += ",flag_set_rate"
            sql += ",folder"
            sql += ",clc_slip_status_icon"
            sql += ",flag_slips_unbilled"
            sql += ",flag_slips_unapproved"
            sql += ",flag_slips_onhold"
            sql += ",clc_inv_mthd"
            sql += ",flag_slips_incomplete"
            sql += ",quickview_type"
            sql += ",quickview_services"
            sql += ",department"
            sql += ",project_type_display"
            sql += ",clc_code_t_act_fees"
            sql += ",clc_code_t_act_hrs"
            sql += ",clc_code_t_act_fees_add"
            sql += ",clc_code_t_act_hrs_add"
            sql += ",clc_code_t_act_prcntg"
            sql += ",clc_code_t_act_prcntg_add"
            sql += ",clc_code_t_act_rate"
            sql += ",clc_code_tot_act_rate_add"
            sql += ",clc_code_t_bgt_fees_fix"
            sql += ",clc_code_t_bdgt_hrs"
            sql += ",clc_code_t_bdgt_fees_fix_add"
            sql += ",clc_code_t_bdgt_hrs_add"
            sql += ",clc_code_t_bgt_rate"
            sql += ",clc_code_t_bdgt_rate_add"
            sql += ",clc_code_t_inv_fees"
            sql += ",clc_code_t_inv_hrs"
            sql += ",clc_code_t_inv_fees_add"
            sql += ",clc_code_t_inv_hrs_add"
            sql += ",clc_code_t_inv_prcnt"
            sql += ",clc_code_t_inv_prcnt_add"
            sql += ",clc_code_t_inv_remng"
            sql += ",clc_code_t_inv_remng_add"
            sql += ",clc_flag_draft_invoice_exists"
            sql += ",clc_inv_t_bill_fees"
            sql += ",clc_inv_t_bill_prcnt"
            sql += ",clc_phase_t_act_fees"
            sql += ",clc_phase_t_act_hrs"
            sql += ",clc_phase_t_act_prcnt"
            sql += ",clc_phase_t_act_rate"
            sql += ",clc_t_prcnt_phase_compl"
            sql += ",clc_phase_t_bgt_fees_fix"
            sql += ",clc_phase_t_bgt_fees_hrly"
            sql += ",clc_phase_t_bgt_fees_t"
            sql += ",clc_phase_t_bgt_hrs"
            sql += ",clc_phase_t_bgt_prcnt"
            sql += ",clc_phase_t_bdgt_rate"
            sql += ",clc_phase_t_inv_fees_fix"
            sql += ",clc_phase_t_inv_fees_hrly"
            sql += ",clc_phase_t_inv_fees_remng"
            sql += ",clc_phase_t_inv_fees_remng_fix"
            sql += ",clc_phase_t_inv_fees_t"
            sql += ",clc_phase_t_inv_prcnt"
            sql += ",clc_project_retainer_balance"
            sql += ",clc_t_cost"
            sql += ",clc_t_invoiced"
            sql += ",clc_t_net"
            sql += ",clc_t_profit_accrued"
            sql += ",clc_t_profit_cash"
            sql += ",clc_t_profitability"
            sql += ",clc_last_inv_amnt"
            sql += ",clc_last_inv_date"
            sql += ",clc_t_paid"
            sql += ",clc_t_project_balance"
            sql += ",clc_phase_t_act_fees_cap"
            sql += ",clc_phase_t_act_hrs_cap"
            sql += ",clc_phase_t_act_prcnt_cap"
            sql += ",clc_phase_t_act_rate_cap"
            sql += ",qb_job_name"
            sql += ",project_folder_path"
            sql += ",clc_phase_t_bdgt_prcnt_fix"
            sql += ",clc_t_credit"
            sql += ",clc_phase_t_act_prcnt_t"
            sql += ",clc_phase_t_act_hrs_t"
            sql += ",clc_phase_t_act_rate_t"
            sql += ",clc_phase_t_act_fees_t"
            sql += ",clc_phase_t_exps"
            sql += ",qblinkid"
            sql += ",clc_phase_t_inv_prcnt_fix"
            sql += ",invoice_output"
            sql += ",flag_use_estimated_progress) "
            sql += "SELECT "
            sql += "'Edit Project Name'"
            sql += ",project_leader_id"
            sql += ", contact_id"
            ' With pIsTemplateDupe the copy is forced to 'Active'; otherwise it keeps whatever
            ' status the source project has.
            If Not pIsTemplateDupe Then
                sql += ",status"
            Else
                sql += ",'Active'"
            End If
            sql += ",'" & sqlNewProjectNumber & "'"
            sql += ",'" & newProjectID & "'"
            sql += ",ol_client_id"
            sql += ",color"
            ' DateTime.Now is written into the SQL text as a quoted literal in the current
            ' culture's date format, so the server has to parse that text as a date.
            sql += ",'" & DateTime.Now & "'"
            sql += ",'" & DateTime.Now & "'"
            sql += ",flag_internal"
            sql += ",originator_id"
            sql += ",principle_id"
            sql += ",flag_published"
            sql += ",flag_rfp"
            sql += ",flag_selected_project"
            sql += ",flag_slip_approval"
            sql += ",sequence_nr"
            sql += ",clc_category"
            sql += ",flag_billable"
            sql += ",'" & HttpContext.Current.Session("gs_user_id") & "'"
            sql += ",'" & HttpContext.Current.Session("gs_user_id") & "'"
            sql += ",project_type_id"
            sql += ",clc_contact_name"
            sql += ",clc_project_leader_name"
            sql += ",clc_project_type_name"
            sql += ",clc_project_principle_name"
            sql += ",'Edit Project Name'"
            sql += ",flag_use_tasks_for_time"
            sql += ",flag_inherit_job_code_phases"
            sql += ",flag_set_budget_by_percent"
            sql += ",user_total_budget_fees"
            sql += ",flag_set_rate"
            ' REPLACE changes every occurrence of the old number inside the folder text. Example:
            ' folder 'Projects\1001 Tower' with old number 1001 and new number 1002 becomes
            ' 'Projects\1002 Tower'; if the old number also appears elsewhere in the path, it is
            ' changed there as well.
            sql += ",REPLACE(folder,'" & Replace(oOldProjectNumber, "'", "''") & "','" & sqlNewProjectNumber & "')"
            sql += ",clc_slip_status_icon"
            sql += ",flag_slips_unbilled"
            sql += ",flag_slips_unapproved"
            sql += ",flag_slips_onhold"
            sql += ",clc_inv_mthd"
            sql += ",flag_slips_incomplete"
            sql += ",quickview_type"
            sql += ",quickview_services"
            sql += ",department"
            sql += ",project_type_display"
            sql += ",clc_code_t_act_fees"
            sql += ",clc_code_t_act_hrs"
            sql += ",clc_code_t_act_fees_add"
            sql += ",clc_code_t_act_hrs_add"
            sql += ",clc_code_t_act_prcntg"
            sql += ",clc_code_t_act_prcntg_add"
            sql += ",clc_code_t_act_rate"
            sql += ",clc_code_tot_act_rate_add"
            sql += ",clc_code_t_bgt_fees_fix"
            sql += ",clc_code_t_bdgt_hrs"
            sql += ",clc_code_t_bdgt_fees_fix_add"
            sql += ",clc_code_t_bdgt_hrs_add"
            sql += ",clc_code_t_bgt_rate"
            sql += ",clc_code_t_bdgt_rate_add"
            sql += ",clc_code_t_inv_fees"
            sql += ",clc_code_t_inv_hrs"
            sql += ",clc_code_t_inv_fees_add"
            sql += ",clc_code_t_inv_hrs_add"
            sql += ",clc_code_t_inv_prcnt"
            sql += ",clc_code_t_inv_prcnt_add"
            sql += ",clc_code_t_inv_remng"
            sql += ",clc_code_t_inv_remng_add"
            sql += ",clc_flag_draft_invoice_exists"
            sql += ",clc_inv_t_bill_fees"
            sql += ",clc_inv_t_bill_prcnt"
            sql += ",clc_phase_t_act_fees"
            sql += ",clc_phase_t_act_hrs"
            sql += ",clc_phase_t_act_prcnt"
            sql += ",clc_phase_t_act_rate"
            sql += ",clc_t_prcnt_phase_compl"
            sql += ",clc_phase_t_bgt_fees_fix"
            sql += ",clc_phase_t_bgt_fees_hrly"
            sql += ",clc_phase_t_bgt_fees_t"
            sql += ",clc_phase_t_bgt_hrs"
            sql += ",clc_phase_t_bgt_prcnt"
            sql += ",clc_phase_t_bdgt_rate"
            sql += ",clc_phase_t_inv_fees_fix"
            sql += ",clc_phase_t_inv_fees_hrly"
            sql += ",clc_phase_t_inv_fees_remng"
            sql += ",clc_phase_t_inv_fees_remng_fix"
            sql += ",clc_phase_t_inv_fees_t"
            sql += ",clc_phase_t_inv_prcnt"
            ' The retainer balance of the copy starts at 0 instead of inheriting the source
            ' project's balance.
            sql += ",0"
            sql += ",clc_t_cost"
            sql += ",clc_t_invoiced"
            sql += ",clc_t_net"
            sql += ",clc_t_profit_accrued"
            sql += ",clc_t_profit_cash"
            sql += ",clc_t_profitability"
            sql += ",clc_last_inv_amnt"
            sql += ",clc_last_inv_date"
            sql += ",clc_t_paid"
            sql += ",clc_t_project_balance"
            sql += ",clc_phase_t_act_fees_cap"
            sql += ",clc_phase_t_act_hrs_cap"
            sql += ",clc_phase_t_act_prcnt_cap"
            sql += ",clc_phase_t_act_rate_cap"
            sql += ",qb_job_name"
            sql += ",project_folder_path"
            sql += ",clc_phase_t_bdgt_prcnt_fix"
            sql += ",clc_t_credit"
            sql += ",clc_phase_t_act_prcnt_t"
            sql += ",clc_phase_t_act_hrs_t"
            sql += ",clc_phase_t_act_rate_t"
            sql += ",clc_phase_t_act_fees_t"
            sql += ",clc_phase_t_exps"
            ' qblinkid is not carried over; the copy starts with NULL in that column.
            sql += ",NULL"
            sql += ",clc_phase_t_inv_prcnt_fix"
            sql += ",invoice_output"
            sql += ",flag_use_estimated_progress "
            ' Only the source row matches this WHERE. If projectId matches no project, nothing is
            ' inserted here, and the child copies that filter on the same id find nothing to copy
            ' either.
            sql += "FROM project WHERE Project_Id='" & projectId & "';"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sql)
            'end copying project.'

            'copy project address
            sql = "INSERT INTO Project_Address ("
            ' Address rows are copied with the new project id. The address id is one GUID
            ' generated in VB for the whole statement, unlike the NEWID() per row used by the
            ' later copies.
            sql += " project_address_id"
            sql += ",project_id"
            sql += ",ol_client_id"
            sql += ",project_address1"
            sql += ",project_address2"
            sql += ",project_city"
            sql += ",project_status"
            sql += ",project_zip"
            sql += ",project_state"
            sql += ",project_country) "
            sql += "SELECT "
            sql += "'" & System.Guid.NewGuid.ToString & "'"
            sql += ",'" & newProjectID & "'"
            sql += ",ol_client_id"
            sql += ",project_address1"
            sql += ",project_address2"
            sql += ",project_city"
            sql += ",project_status"
            sql += ",project_zip"
            sql += ",project_state"
            sql += ",project_country "
            sql += "FROM Project_Address WHERE Project_Id='" & projectId & "';"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sql)
            'End of copying project address

            'Copy project member
            sql = "INSERT INTO project_member ("
            ' Members are copied with a fresh id per row; their time and expense totals and
            ' qblinkid start as NULL, and both dates and both user columns are set to now and the
            ' session user.
            sql += "project_member_id"
            sql += ",project_team_id"
            sql += ",role_id"
            sql += ",ol_client_id"
            sql += ",shuffle"
            sql += " ,sort_order"
            sql += ",bill_rate"
            sql += ",flag_active"
            sql += ",flag_approve_slips"
            sql += " ,flag_use_for_proposal"
            sql += " ,user_bio"
            sql += " ,user_id"
            sql += " ,project_id"
            sql += ",user_photo"
            sql += ",clc_total_amount_time"
            sql += ",clc_total_hours_time"
            sql += ",clc_total_amount_expense"
            sql += " ,clc_total_hours_expense"
            sql += " ,create_date"
            sql += " ,modify_date"
            sql += ",created_by_id"
            sql += " ,modified_by_id"
            sql += " ,member_role"
            sql += ",qblinkid) "
            sql += "SELECT "
            sql += "NEWID()"
            sql += ",project_team_id"
            sql += ",role_id"
            sql += ",ol_client_id"
            sql += ",shuffle"
            sql += " ,sort_order"
            sql += ",bill_rate"
            sql += ",flag_active"
            sql += ",flag_approve_slips"
            sql += " ,flag_use_for_proposal"
            sql += " ,user_bio"
            sql += " ,user_id"
            sql += ",'" & newProjectID & "'"
            sql += ",user_photo"
            sql += ",NULL"
            sql += ",NULL"
            sql += ",NULL"
            sql += ",NULL"
            sql += ",'" & DateTime.Now & "'"
            sql += ",'" & DateTime.Now & "'"
            sql += ",'" & HttpContext.Current.Session("gs_user_id") & "'"
            sql += ",'" & HttpContext.Current.Session("gs_user_id") & "'"
            sql += ",member_role"
            sql += ",NULL "
            sql += "FROM project_member WHERE Project_Id='" & projectId & "';"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sql)
            'End of copying project member

            'Copy project contact
            sql = "INSERT INTO project_contact ("
            ' Contact links get fresh ids, the new project id and the new project number; every
            ' other column, including is_default and the role, comes from the source rows.
            sql += "project_contact_id"
            sql += ",is_active"
            sql += ",contact_id"
            sql += " ,is_default"
            sql += ",project_number"
            sql += ",project_id"
            sql += ",contact_role"
            sql += " ,sort_order"
            sql += " ,shuffle"
            sql += ",ol_client_id"
            sql += ",role_id"
            sql += ",qblinkid) "
            sql += "SELECT "
            sql += "NEWID()"
            sql += ",is_active"
            sql += ",contact_id"
            sql += " ,is_default"
            sql += ",'" & sqlNewProjectNumber & "'"
            sql += ",'" & newProjectID & "'"
            sql += ",contact_role"
            sql += " ,sort_order"
            sql += " ,shuffle"
            sql += ",ol_client_id"
            sql += ",role_id"
            sql += ",NULL "
            sql += "FROM project_contact WHERE Project_Id='" & projectId & "';"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sql)
            'End of copying project contact

            'Copy project phase
            sql = "INSERT INTO project_phase ("
            ' Each copied phase gets a fresh id, while pref_phase_id is loaded with the source
            ' phase's project_phase_id. That link lets the UPDATEs below translate parent ids,
            ' phase-job-code links, task types and tasks from source phases to their copies.
            ' Actual, invoiced and capped figures start as NULL, and both task percentages start
            ' at 0.
            sql += "project_phase_id "
            sql += ",flag_active"
            sql += ",hourly_fee"
            sql += ",flag_hourly_cap"
            sql += ",flag_hourly_fee"
            sql += ",phase_name"
            sql += ",project_id"
            sql += ",flag_show_on_invoice"
            sql += ",sort_order"
            sql += ",shuffle"
            sql += ",phase_type"
            sql += ",ol_client_id"
            sql += ",parent_id"
            sql += ",pref_phase_id"
            sql += ",flag_tasks_loaded"
            sql += ",budget_fees_hourly"
            sql += ",budget_fees_fixed"
            sql += ",budget_hours"
            sql += ",clc_actual_fees_total"
            sql += ",clc_actual_hours"
            sql += ",clc_budget_hours"
            sql += ",clc_variance_hours"
            sql += ",clc_variance_fees_total"
            sql += ",clc_budget_fees_fixed"
            sql += ",node_expanded"
            sql += ",node_last_child"
            sql += ",node_has_children"
            sql += ",node_is_parent"
            sql += ",clc_actual_percent"
            sql += ",clc_actual_rate"
            sql += ",clc_budget_fees_hourly"
            sql += ",clc_budget_percent"
            sql += ",clc_invoiced_fees_fixed"
            sql += ",clc_invoiced_fees_hourly"
            sql += ",clc_invoiced_fees_remaining"
            sql += ",clc_invoiced_percent"
            sql += ",clc_budget_rate"
            sql += ",clc_node_symbol"
            sql += ",clc_node_type"
            sql += ",clc_budget_fees_total"
            sql += ",budget_percent"
            sql += ",budget_rate"
            sql += ",invoice_bill_percent"
            sql += ",invoice_bill_fees"
            sql += ",clc_invoiced_fees_remaining_t"
            sql += ",clc_invoice_bill_fees"
            sql += ",clc_invoice_bill_percent"
            sql += ",node_expanded_for_billing"
            sql += ",clc_qv_cost"
            sql += ",clc_qv_remaining"
            sql += ",clc_qv_billed"
            sql += ",clc_actual_hours_cap"
            sql += ",clc_tasks_actual_hours"
            sql += ",clc_tasks_budget_hours"
            sql += ",clc_tasks_percent"
            sql += ",clc_actual_fees_total_cap"
            sql += ",clc_budget_percent_fixed"
            sql += ",clc_quickview_bars"
            sql += ",clc_expenses"
            sql += ",clc_t_bdgt_hrs_compl_tsks"
            sql += ",invoiced_amount_matrix"
            sql += ",invoiced_amount_time"
            sql += ",clc_actual_percent_cap"
            sql += ",qblinkid"
            sql += ",clc_display_phasename"
            sql += ",clc_actual_fees_cap_hrly"
            sql += ",clc_actual_hours_cap_hrly"
            sql += ",clc_actual_percent_cap_hrly"
            sql += ",parent_id_copy"
            sql += ",clc_expenses_reimb"
            sql += ",clc_invoiced_fees_add"
            sql += ",modify_date"
            sql += ",clc_tasks_percent_estimated, invoice_sort_order, node_level) "
            sql += "SELECT "
            sql += "NEWID()"
            sql += ",flag_active"
            sql += ",hourly_fee"
            sql += ",flag_hourly_cap"
            sql += ",flag_hourly_fee"
            sql += ",phase_name"
            sql += ",'" & newProjectID & "'"
            sql += ",flag_show_on_invoice"
            sql += ",sort_order"
            sql += ",shuffle"
            sql += ",phase_type"
            sql += ",ol_client_id"
            ' parent_id still holds the source parent's id at this point; the UPDATE after this
            ' INSERT maps it onto the copied parent.
            sql += ",parent_id"
            ' The source phase id goes into pref_phase_id of the copy and stays there until the
            ' phase UPDATE further down replaces it with the source's own pref_phase_id.
            sql += ",project_phase_id"
            sql += ",flag_tasks_loaded"
            sql += ",budget_fees_hourly"
            sql += ",budget_fees_fixed"
            sql += ",budget_hours"
            sql += ",NULL"
            sql += ",NULL"
            sql += ",clc_budget_hours"
            sql += ",clc_variance_hours"
            sql += ",clc_variance_fees_total"
            sql += ",clc_budget_fees_fixed"
            sql += ",node_expanded"
            sql += ",node_last_child"
            sql += ",node_has_children"
            sql += ",node_is_parent"
            sql += ",clc_actual_percent"
            sql += ",NULL"
            sql += ",clc_budget_fees_hourly"
            sql += ",clc_budget_percent"
            sql += ",NULL"
            sql += ",NULL"
            sql += ",clc_invoiced_fees_remaining"
            sql += ",NULL"
            sql += ",clc_budget_rate"
            sql += ",clc_node_symbol"
            sql += ",clc_node_type"
            sql += ",clc_budget_fees_total"
            sql += ",budget_percent"
            sql += ",budget_rate"
            sql += ",NULL"
            sql += ",NULL"
            sql += ",clc_invoiced_fees_remaining_t"
            sql += ",NULL"
            sql += ",NULL"
            sql += ",node_expanded_for_billing"
            sql += ",clc_qv_cost"
            sql += ",clc_qv_remaining"
            sql += ",clc_qv_billed"
            sql += ",NULL"
            sql += ",clc_tasks_actual_hours"
            sql += ",clc_tasks_budget_hours"
            sql += ",0 as clc_tasks_percent"
            sql += ",NULL"
            sql += ",clc_budget_percent_fixed"
            sql += ",clc_quickview_bars"
            sql += ",clc_expenses"
            sql += ",clc_t_bdgt_hrs_compl_tsks"
            sql += ",invoiced_amount_matrix"
            sql += ",invoiced_amount_time"
            sql += ",NULL"
            sql += ",NULL"
            sql += ",clc_display_phasename"
            sql += ",NULL"
            sql += ",NULL"
            sql += ",NULL"
            sql += ",parent_id_copy"
            sql += ",clc_expenses_reimb"
            sql += ",clc_invoiced_fees_add"
            sql += ",'" & DateTime.Now & "'"
            sql += ",0 as clc_tasks_percent_estimated, invoice_sort_order, node_level "
            sql += "FROM project_phase WHERE Project_Id='" & projectId & "';"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sql)


            'Update Project phase

            sql = "UPDATE project_phase SET parent_id = PT.project_phase_id" &
                " FROM project_phase INNER JOIN project_phase PT ON project_phase.parent_id = PT.pref_phase_id" &
                " WHERE project_phase.project_id = '" & newProjectID & "'"
            ' Remaps parent ids of the copied phases: the source parent id held in parent_id is
            ' matched against pref_phase_id to find the copy of that parent. Example: source A (id
            ' a1) with child B (parent a1) is copied to A2 (pref a1) and B2 (parent a1); the join
            ' finds A2 and sets B2.parent_id to A2's id. This must run while pref_phase_id still
            ' holds source ids.
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sql)


            'Copy project job Code

            sql = "INSERT INTO project_job_code ("
            ' Job codes follow the same scheme as phases: a fresh id, pref_job_code_id holding the
            ' source id, parent_id still pointing at source rows, and qblinkid plus both
            ' QBAccountId columns starting as NULL.
            sql += "project_job_code_id"
            sql += ",flag_active"
            sql += ",bill_rate"
            sql += ",budget_fees"
            sql += ",budget_hours"
            sql += ",flag_cap"
            sql += ",project_id"
            sql += ",sort_order"
            sql += ",shuffle"
            sql += ",ol_client_id"
            sql += ",job_code_name"
            sql += ",parent_id"
            sql += ",pref_job_code_id"
            sql += ",node_expanded"
            sql += ",node_has_children"
            sql += ",node_last_child"
            sql += ",node_is_parent"
            sql += ",clc_actual_fees"
            sql += ",clc_actual_hours"
            sql += ",clc_actual_percent"
            sql += ",clc_actual_rate"
            sql += ",clc_budget_rate"
            sql += ",clc_invoiced_fees"
            sql += ",clc_invoiced_percent"
            sql += ",clc_invoiced_remaining"
            sql += ",budget_rate"
            sql += ",tax_slipspecific_rate"
            sql += ",tax_tworates_userate1"
            sql += ",tax_tworates_userate2"
            sql += ",clc_qv_cost"
            sql += ",clc_qv_billed"
            sql += ",clc_qv_remaining"
            sql += ",clc_budget_hours"
            sql += ",clc_budget_fees"
            sql += ",clc_quickview_bars"
            sql += ",qblinkid"
            sql += ",clc_display_jobcodename"
            sql += ",parent_id_copy"
            sql += ",modify_date"
            sql += ",QBAccountId1"
            sql += ",QBAccountId2) "
            sql += "SELECT "
            sql += "NEWID()"
            sql += ",flag_active"
            sql += ",bill_rate"
            sql += ",budget_fees"
            sql += ",budget_hours"
            sql += ",flag_cap"
            sql += ",'" & newProjectID & "'"
            sql += ",sort_order"
            sql += ",shuffle"
            sql += ",ol_client_id"
            sql += ",job_code_name"
            sql += ",parent_id"
            ' The source job code id is kept in pref_job_code_id; the parent remap and the
            ' phase-job-code remap below both match on it before it is replaced further down.
            sql += ",project_job_code_id"
            sql += ",node_expanded"
            sql += ",node_has_children"
            sql += ",node_last_child"
            sql += ",node_is_parent"
            sql += ",clc_actual_fees"
            sql += ",clc_actual_hours"
            sql += ",clc_actual_percent"
            sql += ",clc_actual_rate"
            sql += ",clc_budget_rate"
            sql += ",clc_invoiced_fees"
            sql += ",clc_invoiced_percent"
            sql += ",clc_invoiced_remaining"
            sql += ",budget_rate"
            sql += ",tax_slipspecific_rate"
            sql += ",tax_tworates_userate1"
            sql += ",tax_tworates_userate2"
            sql += ",clc_qv_cost"
            sql += ",clc_qv_billed"
            sql += ",clc_qv_remaining"
            sql += ",clc_budget_hours"
            sql += ",clc_budget_fees"
            sql += ",clc_quickview_bars"
            sql += ",NULL"
            sql += ",clc_display_jobcodename"
            sql += ",parent_id_copy"
            sql += ",'" & DateTime.Now & "'"
            sql += ",NULL"
            sql += ",NULL "
            sql += "FROM project_job_code WHERE Project_Id='" & projectId & "';"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sql)

            'Update project job code
            sql = "UPDATE project_job_code SET parent_id = PT.project_job_code_id" &
                " FROM project_job_code INNER JOIN project_job_code PT ON project_job_code.parent_id = PT.pref_job_code_id" &
                " WHERE project_job_code.project_id = '" & newProjectID & "'"
            ' Same parent remap as for phases: the source parent id in parent_id is matched
            ' against pref_job_code_id of the copies.
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sql)

            'End of Copy job code

            'Copy project phase job code
            sql = "INSERT INTO project_phase_job_code ("
            ' Link rows are copied from the source project's phases with their old phase and job
            ' code ids; the two UPDATEs after this INSERT find the new rows by their ol_client_id
            ' of 99 and swap in the ids of the copies.
            sql += "project_phase_job_code_id "
            sql += " ,project_phase_id"
            sql += ",project_job_code_id"
            sql += ",ol_client_id) "
            sql += "SELECT "
            sql += "NEWID()"
            sql += ",project_phase_job_code.project_phase_id"
            sql += " ,project_job_code_id"
            ' 99 tags the rows written by this copy so the following UPDATEs can find them; the
            ' phase UPDATE after them replaces it with the phase's own ol_client_id.
            sql += ",99 "

            sql += "FROM project_phase inner join project_phase_job_code ON project_phase.[project_phase_id]=project_phase_job_code.project_phase_id "
            sql += "WHERE Project_Id='" & projectId & "';"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sql)

            sql = "UPDATE project_phase_job_code SET project_job_code_id = project_job_code.project_job_code_id" &
                " FROM project_job_code INNER JOIN project_phase_job_code PT ON PT.project_job_code_id = project_job_code.pref_job_code_id" &
                " WHERE PT.ol_client_id = 99"
            ' Swaps each tagged link's job code id for the copied job code whose pref_job_code_id
            ' equals it. It has to run before the next UPDATE, which resets the ol_client_id of 99
            ' that this statement filters on.
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sql)

            sql = "UPDATE project_phase_job_code SET project_phase_id = project_phase.project_phase_id, ol_client_id = project_phase.ol_client_id" &
                " FROM project_phase INNER JOIN project_phase_job_code PT ON PT.project_phase_id = project_phase.pref_phase_id" &
                " WHERE PT.ol_client_id = 99"
            ' Swaps each tagged link's phase id for the copied phase and takes ol_client_id from
            ' that phase, which ends the tagging for these link rows.
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sql)

            sql = "UPDATE project_job_code SET pref_job_code_id = PJC.pref_job_code_id" &
                " FROM project_job_code INNER JOIN project_job_code PJC ON project_job_code.pref_job_code_id = PJC.project_job_code_id" &
                " WHERE project_job_code.project_id = '" & newProjectID & "'"
            ' Once the links are remapped, each copied job code takes its source's own
            ' pref_job_code_id value. Doing this before the link remap would break it, because
            ' that remap matches on the source id held in pref_job_code_id.
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sql)

            'Copy project task type
            sql = "INSERT INTO project_task_type ("
            ' Task types are copied for each source phase, with the source id in pref_task_type_id
            ' and ol_client_id 99; the next UPDATE moves them onto the copied phases while
            ' pref_phase_id still holds source phase ids.
            sql += "project_task_type_id "
            sql += ",description"
            sql += ",project_phase_id"
            sql += ",pref_task_type_id"
            sql += ",ol_client_id) "
            sql += "SELECT "
            sql += "NEWID()"
            sql += ",description"
            sql += ",project_task_type.project_phase_id"
            sql += ",project_task_type_id"
            sql += ",99 "

            sql += "FROM project_phase inner join project_task_type ON project_phase.[project_phase_id]=project_task_type.project_phase_id "
            sql += "WHERE Project_Id='" & projectId & "';"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sql)

            sql = "UPDATE project_task_type SET project_phase_id = project_phase.project_phase_id" &
                " FROM project_phase INNER JOIN project_task_type PT ON PT.project_phase_id = project_phase.pref_phase_id" &
                " WHERE PT.ol_client_id = 99"
            ' Only the phase id changes here. The task types keep ol_client_id 99 until a later
            ' UPDATE takes it from their source rows, so the task UPDATE that copies ol_client_id
            ' from task types still sees 99.
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sql)

            'Copy project task
            sql = "INSERT INTO project_task ("
            ' Tasks get fresh ids, the source id in pref_task_id, status 'Pending', ol_client_id
            ' 99, no completion data and no actual or variance figures. phase_id, parent_id and
            ' project_task_type_id still hold source ids for the UPDATEs below, and
            ' dependency_task_id is copied unchanged.
            sql += "project_task_id"
            sql += ",task_comment"
            sql += " ,completed_by_id"
            sql += ",pref_task_id"
            sql += " ,phase_id"
            sql += ",project_id"
            sql += ",sort_order"
            sql += " ,shuffle"
            sql += ",status"
            sql += " ,task"
            sql += " ,ol_client_id"
            sql += " ,parent_id"
            sql += ",project_task_type_id"
            sql += " ,budget_hours"
            sql += " ,budget_amount"
            sql += ",clc_actual_amount"
            sql += ",clc_actual_hours"
            sql += " ,clc_actual_start_date"
            sql += " ,clc_actual_complete_date"
            sql += ",budget_start_date"
            sql += " ,budget_complete_date"
            sql += ",dependency_task_id"
            sql += " ,dependency_type_id"
            sql += " ,dependency_offset_hrs"
            sql += " ,clc_variance_start_date"
            sql += " ,clc_variance_complete_date"
            sql += ",clc_variance_amount"
            sql += ",clc_variance_hours"
            sql += " ,clc_percent_complete_actual"
            sql += ",create_date"
            sql += ",created_by_id"
            sql += ",modify_date"
            sql += ",modified_by_id"
            sql += ",node_expanded"
            sql += " ,node_has_children"
            sql += " ,node_is_parent"
            sql += " ,node_last_child"
            sql += ",clc_node_symbol"
            sql += ",clc_node_type"
            sql += " ,percent_complete_estimated) "
            sql += "SELECT "
            sql += "NEWID()"
            sql += ",task_comment"
            sql += ",NULL"
            sql += ",project_task_id"
            sql += " ,phase_id"
            sql += ",'" & newProjectID & "'"
            sql += ",sort_order"
            sql += " ,shuffle"
            sql += ",'Pending'"
            sql += " ,task"
            sql += " ,99"
            sql += " ,parent_id"
            sql += ",project_task_type_id"
            sql += " ,budget_hours"
            sql += " ,budget_amount"
            sql += ",NULL"
            sql += ",NULL"
            sql += " ,NULL"
            sql += " ,NULL"
            sql += ",NULL"
            sql += " ,NULL"
            sql += ",dependency_task_id"
            sql += " ,dependency_type_id"
            sql += " ,dependency_offset_hrs"
            sql += " ,NULL"
            sql += " ,NULL"
            sql += ",NULL"
            sql += ",NULL"
            sql += " ,NULL"
            sql += ",'" & DateTime.Now & "'"
            sql += ",'" & HttpContext.Current.Session("gs_user_id") & "'"
            sql += ",'" & DateTime.Now & "'"
            sql += ",'" & HttpContext.Current.Session("gs_user_id") & "'"
            sql += ",node_expanded"
            sql += " ,node_has_children"
            sql += " ,node_is_parent"
            sql += " ,node_last_child"
            sql += ",clc_node_symbol"
            sql += ",clc_node_type"
            sql += " ,NULL "

            sql += "FROM project_task WHERE Project_Id='" & projectId & "';"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sql)

            'Update project task
            sql = "UPDATE project_task SET parent_id = PT.project_task_id" &
                " FROM project_task INNER JOIN project_task PT ON project_task.parent_id = PT.pref_task_id" &
                " WHERE project_task.project_id = '" & newProjectID & "'"
            ' Parent remap for tasks, matching the source parent id in parent_id against
            ' pref_task_id of the copied tasks.
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sql)

            sql = "UPDATE project_task SET phase_id = project_phase.project_phase_id" &
                " FROM project_phase INNER JOIN project_task PT ON PT.phase_id = project_phase.pref_phase_id" &
                " WHERE PT.ol_client_id = 99"
            ' Moves tagged tasks onto the copied phases through pref_phase_id. This must come
            ' before the phase UPDATE further down, which overwrites pref_phase_id.
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sql)

            sql = "UPDATE project_task SET project_task_type_id = PT.project_task_type_id, ol_client_id = PT.ol_client_id" &
                " FROM project_task INNER JOIN project_task_type PT ON PT.pref_task_type_id = project_task.project_task_type_id" &
                " WHERE project_task.ol_client_id = 99"
            ' Moves tagged tasks onto the copied task types through pref_task_type_id.
            ' ol_client_id is taken from the task type, which still carries 99 at this point, so
            ' the tasks stay tagged.
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sql)

            'Update project phase
            sql = "UPDATE project_phase SET pref_phase_id = PP.pref_phase_id, ol_client_id = PP.ol_client_id" &
                " FROM project_phase PP INNER JOIN project_phase ON PP.project_phase_id = project_phase.pref_phase_id"
            ' Gives each copied phase its source's pref_phase_id and ol_client_id. The statement
            ' has no project filter: every phase whose pref_phase_id equals some existing phase id
            ' takes that phase's values.
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sql)

            'Update job code
            sql = "UPDATE project_job_code SET pref_job_code_id = PP.project_job_code_id, ol_client_id = PP.ol_client_id" &
                " FROM project_job_code PP INNER JOIN project_job_code ON PP.project_job_code_id = project_job_code.pref_job_code_id"
            ' pref_job_code_id is set to the value it was joined on, so only ol_client_id changes,
            ' taken from the job code the pref points to. Like the phase UPDATE, this statement
            ' has no project filter.
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sql)

            'Update task type
            sql = "UPDATE project_task_type SET pref_task_type_id = PP.project_task_type_id, ol_client_id = PP.ol_client_id" &
                " FROM project_task_type PP INNER JOIN project_task_type ON PP.project_task_type_id = project_task_type.pref_task_type_id"
            ' Same pattern for task types: pref_task_type_id keeps its value, and ol_client_id is
            ' taken from the source task type, replacing 99 on the copies.
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sql)

            'Update task
            sql = "UPDATE project_task SET pref_task_id = PP.project_task_id, ol_client_id = PP.ol_client_id" &
                " FROM project_task PP INNER JOIN project_task ON PP.project_task_id = project_task.pref_task_id"
            ' Same pattern for tasks: the copies lose the 99 tag by taking ol_client_id from the
            ' source task that pref_task_id points to.
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sql)

            'Update task type
            sql = "UPDATE project_task_type SET pref_task_type_id = PTT.pref_task_type_id" &
                " FROM project_task_type INNER JOIN project_task_type PTT ON project_task_type.pref_task_type_id = PTT.project_task_type_id" &
                " WHERE PTT.project_phase_id IN (SELECT project_phase_id FROM project_phase WHERE project_id = '" & projectId & "'); "
            ' With every remap done, each task type whose pref points at a task type in the source
            ' project's phases takes that source row's own pref_task_type_id.
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sql)

            'Update task
            sql = "UPDATE project_task SET pref_task_id = PT.pref_task_id" &
                " FROM project_task  INNER JOIN project_task PT ON project_task.pref_task_id = PT.project_task_id" &
                " WHERE project_task.project_id = '" & newProjectID & "'; "
            ' Copied tasks take their source task's pref_task_id the same way; this statement is
            ' limited to the new project.
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sql)

            'Copy Start Date and project_srtat_date for newly created project.

            sql = "INSERT INTO event ("
            ' Only events of the single event_type_id named in the WHERE clause are copied. Their
            ' dates, duration and progress fields start as NULL, and each copy gets a fresh
            ' GUIDevent_id from NewID().
            sql += "Project_id"
            sql += ",create_date"
            sql += ",modify_date"
            sql += ",created_by_id"
            sql += ",modified_by_id"
            sql += ", event_date"
            sql += ", start_datetime"
            sql += ", duration"
            sql += ", end_datetime"
            sql += ",flag_progress_done"
            sql += ", progress_done_date"
            sql += ", ol_client_id"
            sql += ", GUIDevent_id"
            sql += " ,all_day_event"
            sql += " ,csi_id"
            sql += " ,description"
            sql += ",name"
            sql += " ,user_ids"
            sql += " ,submittal_id"
            sql += " ,event_type_id"
            sql += " ,flag_repeating_event"
            sql += " ,flag_all_day_event"
            sql += " ,clc_flag_outlook"
            sql += " ,clc_eventstatus"
            sql += ",event_type"
            sql += " ,pref_milestone_id"
            sql += " ,event_recurrence_id"
            sql += " ,clc_event_conflict"
            sql += " ,csi_description"
            sql += " ,sort_order"
            sql += ",comments) "
            sql += "SELECT "
            sql += "'" & newProjectID & "'"
            sql += ",'" & DateTime.Now & "'"
            sql += ",'" & DateTime.Now & "'"
            sql += ",'" & HttpContext.Current.Session("gs_user_id") & "'"
            sql += ",'" & HttpContext.Current.Session("gs_user_id") & "'"
            sql += ", NULL"
            sql += ", NULL"
            sql += ", NULL"
            sql += ", NULL"
            sql += ",NULL"
            sql += ", NULL"
            sql += ", ol_client_id"
            sql += ", NewID()"
            sql += " ,all_day_event"
            sql += " ,csi_id"
            sql += " ,description"
            sql += ",name"
            sql += " ,user_ids"
            sql += " ,submittal_id"
            sql += " ,event_type_id"
            sql += " ,flag_repeating_event"
            sql += " ,flag_all_day_event"
            sql += " ,clc_flag_outlook"
            sql += " ,clc_eventstatus"
            sql += ",event_type"
            sql += " ,pref_milestone_id"
            sql += " ,event_recurrence_id"
            sql += " ,clc_event_conflict"
            sql += " ,csi_description"
            sql += " ,sort_order"
            sql += ",comments "
            sql += "FROM event WHERE Project_Id='" & projectId & "' AND event_type_id ='00000001-0000-0000-0000-000000000000';"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sql)
            'End of copy Start Date and project_srtat_date for newly created project.

            'Copy project_bill'

            sql = "INSERT INTO project_bill ("
            ' Billing settings are copied; last invoice amount, date and number, previous_balance
            ' and invoice_balance_due start as NULL.
            sql += "project_bill_id "
            sql += ",project_id"
            sql += ",ol_client_id"
            sql += " ,charge_status"
            sql += " ,flag_compound_interest"
            sql += ",interest_rate"
            sql += ",interest_terms"
            sql += ",last_invoice_amount"
            sql += ",last_invoice_date"
            sql += ",last_invoice_no"
            sql += ",payment_terms"
            sql += ",previous_balance"
            sql += ",project_balance_adjustment"
            sql += ",invoice_method"
            sql += " ,flag_cap"
            sql += ",hourly_cap_amount"
            sql += ",adjustment_type"
            sql += " ,adjustment_by"
            sql += ",adjustment_amount"
            sql += " ,adjustment_apply_to"
            sql += " ,adjustment_description"
            sql += " ,expense_markup_by"
            sql += " ,expense_markup_amount"
            sql += " ,show_optional_report"
            sql += " ,flag_include_statement"
            sql += " ,flag_show_retainer"
            sql += ",invoice_report"
            sql += " ,invoice_message"
            sql += ",invoice_title"
            sql += ",flag_invoice_msg_top"
            sql += " ,tax_rate1"
            sql += " ,tax_rate2"
            sql += " ,unit_cost_size"
            sql += " ,unit_cost_rate"
            sql += " ,unit_cost_units"
            sql += " ,tax_method"
            sql += ",tax_rate_time"
            sql += " ,tax_rate_exp"
            sql += ",flag_invoice_time"
            sql += " ,flag_invoice_time_showrate"
            sql += " ,flag_invoice_exp"
            sql += " ,flag_invoice_time_showhrs"
            sql += " ,invoice_time_method"
            sql += ",invoice_exp_method"
            sql += " ,invoice_summarize_by"
            sql += " ,flag_invoice_exp_qtyrate"
            sql += ",flag_show_fee_calc"
            sql += ",invoice_balance_due"
            sql += " ,dsedpe_rate"
            sql += ",dsedpe_type"
            sql += ",poc_value"
            sql += ",poc_percent"
            sql += " ,poc_fees_clc"
            sql += ",invoice_output "
            sql += ", Flag_Show_Task) "
            sql += "SELECT "
            sql += "NEWID()  "
            sql += ",'" & newProjectID & "'"
            sql += ",ol_client_id"
            sql += " ,charge_status"
            sql += " ,flag_compound_interest"
            sql += ",interest_rate"
            sql += ",interest_terms"
            sql += ",NULL"
            sql += ",NULL"
            sql += ",NULL"
            sql += ",payment_terms"
            sql += ",NULL"
            sql += ",project_balance_adjustment"
            sql += ",invoice_method"
            sql += " ,flag_cap"
            sql += ",hourly_cap_amount"
            sql += ",adjustment_type"
            sql += " ,adjustment_by"
            sql += ",adjustment_amount"
            sql += " ,adjustment_apply_to"
            sql += " ,adjustment_description"
            sql += " ,expense_markup_by"
            sql += " ,expense_markup_amount"
            sql += " ,show_optional_report"
            sql += " ,flag_include_statement"
            sql += " ,flag_show_retainer"
            sql += ",invoice_report"
            sql += " ,invoice_message"
            sql += ",invoice_title"
            sql += ",flag_invoice_msg_top"
            sql += " ,tax_rate1"
            sql += " ,tax_rate2"
            sql += " ,unit_cost_size"
            sql += " ,unit_cost_rate"
            sql += " ,unit_cost_units"
            sql += " ,tax_method"
            sql += ",tax_rate_time"
            sql += " ,tax_rate_exp"
            sql += ",flag_invoice_time"
            sql += " ,flag_invoice_time_showrate"
            sql += " ,flag_invoice_exp"
            sql += " ,flag_invoice_time_showhrs"
            sql += " ,invoice_time_method"
            sql += ",invoice_exp_method"
            sql += " ,invoice_summarize_by"
            sql += " ,flag_invoice_exp_qtyrate"
            sql += ",flag_show_fee_calc"
            sql += ",NULL"
            sql += " ,dsedpe_rate"
            sql += ",dsedpe_type"
            sql += ",poc_value"
            sql += ",poc_percent"
            sql += " ,poc_fees_clc"
            sql += ",invoice_output "
            sql += ",Flag_Show_Task "
            sql += "FROM project_bill WHERE Project_Id='" & projectId & "';"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sql)

            'End of copying project_bill

            'Copy project_document
            sql = "INSERT INTO document ("
            ' Copies every document linked to the source project through document_project, setting
            ' clc_project_id to the new id and replacing the old number in file_unc_path. At this
            ' stage the copies are not linked yet and their parent_id still points at source
            ' documents. The steps after the link copy repoint both, then delete every copy that
            ' is not a folder.
            sql += "document_id "
            sql += ",create_date"
            sql += ",modify_date"
            sql += ",document_date"
            sql += ",pref_document_type_id"
            sql += ",pref_document_template_id"
            sql += ",description"
            sql += ",title"
            sql += ",record_type"
            sql += ",parent_id"
            sql += ",sort_order"
            sql += ",ol_client_id"
            sql += ",sequence_nr"
            sql += ",last_viewed_by_id"
            sql += ",source"
            sql += ",proposal_use_flag"
            sql += ",last_viewed_date"
            sql += ",default_contact_id"
            sql += ",clc_file_type_id"
            sql += ",clc_file_type"
            sql += ",created_by_id"
            sql += ",zip_password"
            sql += ",modified_by_id"
            sql += ",clc_project_number"
            sql += ",clc_project_name"
            sql += ",clc_contact_name"
            sql += ",thumbnail"
            sql += ",clc_project_id"
            sql += ",clc_file_ext"
            sql += ",clc_file_type_icon"
            sql += ",clc_file_size"
            sql += ",clc_project_name_full"
            sql += ",shuffle"
            sql += ",document_status"
            sql += ",doc_path"
            sql += ",is_folder"
            sql += ",is_link"
            sql += ",create_key"
            sql += ",file_name"
            sql += ",clc_file_type_icon_fullsize"
            sql += ",is_email"
            sql += ",use_v9filepath"
            sql += ",is_attachment"
            sql += ",clc_project_folder"
            sql += ",lock_status"
            sql += ",file_storage_structure"
            sql += ",flag_use"
            sql += ",temp_internal"
            sql += ",file_unc_path) "
            sql += "SELECT "
            sql += "NEWID()  "
            sql += ",'" & DateTime.Now & "'"
            sql += ",'" & DateTime.Now & "'"
            sql += ",'" & DateTime.Now & "'"
            sql += ",pref_document_type_id"
            sql += ",pref_document_template_id"
            sql += ",description"
            sql += ",title"
            sql += ",record_type"
            sql += ",parent_id"
            sql += ",sort_order"
            sql += ",document.ol_client_id"
            sql += ",sequence_nr"
            sql += ",NULL"
            sql += ",source"
            sql += ",proposal_use_flag"
            sql += ",NULL"
            sql += ",default_contact_id"
            sql += ",clc_file_type_id"
            sql += ",clc_file_type"
            sql += ",'" & HttpContext.Current.Session("gs_user_id") & "'"
            sql += ",zip_password"
            sql += ",'" & HttpContext.Current.Session("gs_user_id") & "'"
            sql += ",clc_project_number"
            sql += ",clc_project_name"
            sql += ",clc_contact_name"
            sql += ",thumbnail"
            sql += ",'" & newProjectID & "'"
            sql += ",clc_file_ext"
            sql += ",clc_file_type_icon"
            sql += ",clc_file_size"
            ' Read once while the SQL is built, after the project INSERT, so it yields the new
            ' project's number and placeholder name joined by ':', e.g. '1002:Edit Project Name'.
            ' Quotes in the result are doubled before it goes into the literal.
            sql += ",'" & Replace(gf_ExecuteQueryScalar("SELECT Project_Number + ':' + Project_Name FROM Project WHERE Project_Id='" & newProjectID & "';", HttpContext.Current.Session("cnGlobal")), "'", "''") & "'"
            sql += ",shuffle"
            sql += ",document_status"
            sql += ",doc_path"
            sql += ",is_folder"
            sql += ",is_link"
            sql += ",create_key"
            sql += ",file_name"
            sql += ",clc_file_type_icon_fullsize"
            sql += ",is_email"
            sql += ",use_v9filepath"
            sql += ",is_attachment"
            sql += ",clc_project_folder"
            sql += ",lock_status"
            sql += ",file_storage_structure"
            sql += ",flag_use"
            sql += ",temp_internal"
            sql += ",REPLACE(file_unc_path,'" & Replace(oOldProjectNumber, "'", "''") & "','" & sqlNewProjectNumber & "') "

            sql += "FROM document INNER JOIN document_project ON document.document_id=document_project.document_id WHERE Project_Id='" & projectId & "';"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sql)

            'End of copying project_document

            'Cpoy project_document_project
            sql = "INSERT INTO document_project ("
            ' Link rows for the new project are first created with the source document ids; the
            ' loop below repoints each one to the matching copy.
            sql += "document_project_id "
            sql += ",document_id"
            sql += ",project_id"
            sql += ",ol_client_id) "
            sql += "SELECT "
            sql += "NEWID() "
            sql += ",document_id"
            sql += ",'" & newProjectID & "'"
            sql += ",ol_client_id "
            sql += "FROM document_project WHERE Project_Id='" & projectId & "';"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sql)


            Dim oNewDocumentProjectTable As New DataTable
            Dim oNewDocumentTable As New DataTable
            Dim oOldDocumentTable As New DataTable
            Dim oOldProjectDocumentTable As New DataTable

            ' oNewDocumentTable is loaded with the documents whose clc_project_id is the source
            ' project, and oOldDocumentTable with the copies stamped with the new id. Both are
            ' ordered by parent_id then sort_order, and the copies keep both values, so row i of
            ' one is treated as the counterpart of row i of the other.
            oNewDocumentProjectTable = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), "SELECT document_project_id,document_id,project_id FROM document_Project WHERE Project_Id='" & newProjectID & "';")
            oNewDocumentTable = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), "SELECT document_id,clc_Project_Id FROM document WHERE clc_Project_Id='" & projectId & "' ORDER BY  parent_id asc,sort_order asc;")
            oOldDocumentTable = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), "SELECT document_id,clc_Project_Id FROM document WHERE clc_Project_Id='" & newProjectID & "' ORDER BY  parent_id asc,sort_order asc;")

            ' For each new link, finds its document id among the source documents and replaces it
            ' with the copy at the same position. Example: a link holding the id of source row 3
            ' is set to the id in row 3 of oOldDocumentTable; Exit For stops at the first match.
            For rowCount = 0 To oNewDocumentProjectTable.Rows.Count - 1
                For tempCounter = 0 To oNewDocumentTable.Rows.Count - 1
                    If oNewDocumentProjectTable.Rows(rowCount).Item("document_id").ToString = oNewDocumentTable.Rows(tempCounter).Item("document_id").ToString Then
                        sql = "UPDATE document_project "
                        sql &= "SET document_id='" & oOldDocumentTable.Rows(tempCounter).Item(0).ToString & "' "
                        sql &= "WHERE document_project_id='" & oNewDocumentProjectTable.Rows(rowCount).Item("document_project_id").ToString & "';"
                        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sql)
                        Exit For
                    End If
                Next
            Next

            ' Reads the copied documents through the now repointed links, both to create folder
            ' paths on disk and to remap parent ids.
            oOldProjectDocumentTable = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), "SELECT document.document_id,parent_id,file_unc_path,file_name,is_folder FROM document INNER JOIN document_project ON document.document_id=document_project.document_id  WHERE Project_Id='" & newProjectID & "';")
            For rowCount = 0 To oOldProjectDocumentTable.Rows.Count - 1
                Dim filePath As String = ""
                Dim strFileUNCPath As String = ""
                Try
                    strFileUNCPath = oOldProjectDocumentTable.Rows(rowCount).Item("file_unc_path").ToString
                    ' Forward slashes become backslashes so a single split on '\' handles both
                    ' path styles.
                    strFileUNCPath = strFileUNCPath.Replace("/", "\")
                    ' is_folder is compared as text, so only a value whose text is '1' counts;
                    ' NULL turns into '' and the row is skipped.
                    If oOldProjectDocumentTable.Rows(rowCount).Item("is_folder") & "" = "1" Then
                        ' Rebuilds the path one segment at a time from index 1 and creates each
                        ' directory that does not exist. Example: '\\server\share\1002\Plans'
                        ' splits into '', '', 'server', 'share', '1002', 'Plans'; the built paths
                        ' are '\', '\\server', '\\server\share', '\\server\share\1002' and
                        ' '\\server\share\1002\Plans'. An error on any segment, such as the server
                        ' name alone, is swallowed and the loop continues.
                        For tempCounter = 0 To strFileUNCPath.Split("\"c).Length - 1
                            If tempCounter = 0 Then
                                Continue For
                            End If
                            filePath += "\" & strFileUNCPath.Split("\"c)(tempCounter)
                            Try
                                If Not Directory.Exists(filePath) Then
                                    MkDir(filePath)
                                End If
                            Catch ex As Exception

                            End Try
                        Next
                    End If

                Catch ex As Exception

                End Try
                ' A copied document whose parent_id matches a source document at position t gets
                ' the copy at position t as its parent, using the same pairing as the link loop;
                ' documents with no parent are left alone.
                If (oOldProjectDocumentTable.Rows(rowCount).Item("parent_id") IsNot DBNull.Value AndAlso oOldProjectDocumentTable.Rows(rowCount).Item("parent_id").ToString <> "") Then
                    For tempCounter = 0 To oNewDocumentTable.Rows.Count - 1
                        If oOldProjectDocumentTable.Rows(rowCount).Item("parent_id").ToString = oNewDocumentTable.Rows(tempCounter).Item("document_id").ToString Then
                            sql = "UPDATE document "
                            sql &= "SET parent_id='" & oOldDocumentTable.Rows(tempCounter).Item(0).ToString & "' "
                            sql &= "WHERE document_id='" & oOldProjectDocumentTable.Rows(rowCount).Item("document_id").ToString & "';"
                            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sql)
                            Exit For
                        End If
                    Next
                End If

            Next

            ' Only folder structure survives the copy. Links of the new project to non-folder
            ' documents are deleted first, while the documents still exist for the subquery to
            ' see, and then the non-folder copies themselves.
            sql = "DELETE FROM document_project WHERE document_id IN (SELECT document_id FROM document WHERE ISNULL(is_folder,0) <> 1) AND project_id='" & newProjectID & "';"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sql)

            sql = "DELETE FROM document WHERE clc_Project_Id='" & newProjectID & "' AND ISNULL(is_folder,0) <> 1;"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sql)


            'Copy project_misc
            sql = "INSERT INTO project_misc ("
            ' project_misc is copied with a fresh id, and its start_date is set to now instead of
            ' the source value.
            sql += " project_misc_id "
            sql += "  ,project_id"
            sql += " ,ol_client_id"
            sql += "    ,sitework_unit"
            sql += " ,construction_unit,start_date) "
            sql += "SELECT "
            sql += "NEWID() "
            sql += ",'" & newProjectID & "'"
            sql += " ,ol_client_id"
            sql += "    ,sitework_unit"
            sql += " ,construction_unit, '" & DateTime.Now & "' "
            sql += "FROM project_misc WHERE Project_Id='" & projectId & "';"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sql)
            'End of copying project_misc


            sql = "INSERT INTO project_custom_field ("
            sql += " project_id"
            sql += ",pref_project_custom_field_id"
            sql += ",ol_client_id"
            sql += " ,field_value"
            sql += " ,sort_order) "
            sql += "SELECT "
            sql += "'" & newProjectID & "'"
            sql += ",pref_project_custom_field_id"
            sql += ",ol_client_id"
            sql += " ,field_value"
            sql += " ,sort_order "
            sql += "FROM project_custom_field WHERE Project_Id='" & projectId & "';"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sql)

            ' Runs only for a normal copy: it may advance the client's stored next number, then
            ' records the new project in the session and redirects to its detail page.
            If Not pIsTemplateDupe Then
                ' flag_rfp of the copy decides which counter in preferences is compared and
                ' advanced: project_number when it is 0 or NULL, rfp_number otherwise.
                Dim oPID As Integer = gf_ExecuteQueryScalar("SELECT ISNULL(flag_rfp,0) FROM Project WHERE Project_ID='" & newProjectID & "';", HttpContext.Current.Session("cnGlobal"))

                If oPID = 0 Then
                    sql = "SELECT project_number FROM preferences WHERE ol_client_id='" & HttpContext.Current.Session("gs_ol_client") & "';"
                Else
                    sql = "SELECT rfp_number as project_number FROM preferences WHERE ol_client_id='" & HttpContext.Current.Session("gs_ol_client") & "';"
                End If

                Dim oSRPN As String = String.Empty, oIsInternal As String = String.Empty


                ' The counter is left alone when the copy is internal or when the number used
                ' differs from the stored next number; only the Else branch of the following If
                ' does any work.
                oIsInternal = gf_ExecuteQueryScalar("SELECT ISNULL(flag_internal,0) FROM Project WHERE Project_ID='" & newProjectID & "';", HttpContext.Current.Session("cnGlobal"))
                oSRPN = gf_ExecuteQueryScalar(sql, HttpContext.Current.Session("cnGlobal"))

                'Advance the next project number when the new number was the current one.
                If oSRPN <> pNewProjectNumber OrElse oIsInternal = "1" Then
                Else
                    Dim oStringAndNumber As String = pNewProjectNumber
                    Dim oString As String = oStringAndNumber
                    Dim m As String = Nothing
                    Dim pos As Short = 0, intSpot As Short = 0
                    Dim SubString As String = Nothing
                    Dim subStringAndNumber As String = Nothing
                    Dim sline As Integer
                    Dim OutStr As String
                    Dim StrLen As Integer
                    Dim y As Integer


                    ' The separator is chosen by priority: space first, then '-', then '.'. m
                    ' stays Nothing when none of them occurs.
                    If oStringAndNumber.Contains(" ") Then
                        m = " "
                    ElseIf oStringAndNumber.Contains("-") Then
                        m = "-"
                    ElseIf oStringAndNumber.Contains(".") Then
                        m = "."
                    End If

                    ' In VB string comparison Nothing equals "", so a purely numeric number with
                    ' no separator is simply incremented, e.g. '1001' becomes '1002'. Leading
                    ' zeros are lost in this branch: '0099' becomes '100'.
                    If m = "" And IsNumeric(oStringAndNumber) Then
                        sline = oStringAndNumber
                        sline = sline + 1
                        oStringAndNumber = sline
                    Else

                        ' Without a separator, the split point is the last non-digit before the
                        ' trailing digits; with one, it is the separator's last position. Example:
                        ' 'AB12' gives intSpot 1, prefix 'AB' and number part '12'. If the part
                        ' after the split is not numeric, the conversion below throws and the
                        ' method returns False, after all copies have been written.
                        If m Is Nothing Then
                            intSpot = oStringAndNumber.Length - 1
                            While intSpot >= 0 AndAlso Char.IsDigit(oStringAndNumber(intSpot))
                                intSpot -= 1S
                            End While
                        Else
                            intSpot = oStringAndNumber.LastIndexOf(m)
                        End If
                        ' The prefix keeps the separator; the rest is the numeric part that gets
                        ' incremented.
                        SubString = Left(oStringAndNumber, intSpot + 1)
                        subStringAndNumber = Right(oStringAndNumber, (oStringAndNumber.Length - 1 - intSpot))
                        Dim oSubStringNumber As Integer = subStringAndNumber + 1
                        OutStr = SubString
                        StrLen = subStringAndNumber.Length
                        ' Pads with zeros to keep the width. Str adds a leading space for
                        ' non-negative numbers, so its length is one more than the digit count,
                        ' and the loop from 0 adds exactly the zeros needed. Example: 'P-007'
                        ' gives prefix 'P-', part '007' and value 8; Str(8) is ' 8' with length 2,
                        ' so y runs 0 To 1 and adds '00', giving 'P-008'. 'P-099' becomes 'P-100'
                        ' with no padding.
                        For y = 0 To StrLen - Str(oSubStringNumber).Length
                            OutStr += "0"
                        Next y
                        oStringAndNumber = OutStr & Convert.ToString(oSubStringNumber)
                    End If
                    ' The incremented value is written back to whichever counter was compared,
                    ' with quotes doubled, for the session's client.
                    If oPID = 0 Then
                        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), "UPDATE preferences SET project_number='" & Replace(oStringAndNumber, "'", "''") & "' WHERE ol_client_id='" & HttpContext.Current.Session("gs_ol_client") & "';")
                    Else
                        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), "UPDATE preferences SET rfp_number='" & Replace(oStringAndNumber, "'", "''") & "' WHERE ol_client_id='" & HttpContext.Current.Session("gs_ol_client") & "';")
                    End If
                End If

                ' The session keys let the detail page open on the new project; pname reads back
                ' the placeholder name given to the copy.
                HttpContext.Current.Session("pid") = newProjectID
                HttpContext.Current.Session("pnum") = pNewProjectNumber
                HttpContext.Current.Session("pname") = gf_ExecuteQueryScalar("SELECT Project_Name FROM Project WHERE Project_Id='" & newProjectID & "';", HttpContext.Current.Session("cnGlobal"))
                HttpContext.Current.Session("pagename") = "add_new"

                ' Passing False to Redirect does not end the response here, so execution continues
                ' and the method still reaches Return True.
                HttpContext.Current.Response.Redirect("../Project/ProjectDetailView.aspx?page=Project", False)
            End If

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Returns True when the project's flag_slip_approval is nonzero; a NULL flag counts as 0
    ''' through isnull.
    ''' </summary>
    Public Shared Function gf_IsProjectSlipsRequiredApproval(ByVal projectId As Guid) As Boolean
        Using conn As New SqlClient.SqlConnection(New SQLNative().ConnectionString)
            If conn.State <> ConnectionState.Open Then conn.Open()
            Dim cmd As New SqlClient.SqlCommand

            cmd = conn.CreateCommand
            With cmd
                .CommandText = "SELECT  isnull(flag_slip_approval,0) FROM project WHERE project_id=@project_id"
                .CommandType = CommandType.Text
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@project_id", SqlDbType.UniqueIdentifier)).Value = projectId
            End With

            Dim isSlipApproveReq As Object

            isSlipApproveReq = cmd.ExecuteScalar

            ' The If yields 0 or 1, which the Boolean return type turns into False or True.
            Return If(isSlipApproveReq = 0, 0, 1)
        End Using

    End Function

    ''' <summary>
    ''' Builds one new row from the properties that hold a value and lets a SqlCommandBuilder
    ''' generate the INSERT. It works on the session connection stored under 'cnGlobal', and any
    ''' exception during loading, filling or saving turns into False.
    ''' </summary>
    Public Function Insert_project() As Boolean
        'PURPOSE: Inserts a new row into the project table based on the table columns.
        ' Note: If a value isn't specified here (and it allows nulls) it will be 
        ' inserted as NULL.
        'INPUT   : None
        'RETURNS : True if record successful, False otherwise
        Try
            ' WHERE 1=2 loads the project schema with no rows. This gives NewRow its columns and
            ' lets the command builder derive the INSERT from the SELECT *.
            _da_project = New SqlClient.SqlDataAdapter("SELECT * " & _
                       "FROM project WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))

            _ds_project = New DataSet
            _da_project.Fill(_ds_project)
            _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_project)

            Dim NewRow As DataRow
            NewRow = _ds_project.Tables(0).NewRow
            NewRow.BeginEdit()
            ' project_id is written only when set, so the caller has to assign it; no id is
            ' generated in this method.
            If project_name Is Nothing = False Then NewRow("project_name") = project_name
            If project_leader_id <> Nothing Then NewRow("project_leader_id") = project_leader_id
            If contact_id <> Nothing Then NewRow("contact_id") = contact_id
            If status Is Nothing = False Then NewRow("status") = status
            If project_number Is Nothing = False Then NewRow("project_number") = project_number
            If project_id <> Nothing Then NewRow("project_id") = project_id
            If ol_client_id IsNot Nothing Then NewRow("ol_client_id") = ol_client_id
            If color Is Nothing = False Then NewRow("color") = color
            If create_date <> Nothing Then NewRow("create_date") = create_date
            If modify_date <> Nothing Then NewRow("modify_date") = modify_date
            If flag_internal IsNot Nothing Then NewRow("flag_internal") = flag_internal
            If originator_id <> Nothing Then NewRow("originator_id") = originator_id
            If principle_id <> Nothing Then NewRow("principle_id") = principle_id
            If flag_published IsNot Nothing Then NewRow("flag_published") = flag_published
            If flag_rfp IsNot Nothing Then NewRow("flag_rfp") = flag_rfp
            If flag_selected_project IsNot Nothing Then NewRow("flag_selected_project") = flag_selected_project
            If flag_slip_approval IsNot Nothing Then NewRow("flag_slip_approval") = flag_slip_approval
            If sequence_nr IsNot Nothing Then NewRow("sequence_nr") = sequence_nr
            If clc_category Is Nothing = False Then NewRow("clc_category") = clc_category
            If flag_billable IsNot Nothing Then NewRow("flag_billable") = flag_billable
            If created_by_id <> Nothing Then NewRow("created_by_id") = created_by_id
            If modified_by_id <> Nothing Then NewRow("modified_by_id") = modified_by_id
            If project_type_id <> Nothing Then NewRow("project_type_id") = project_type_id
            If clc_contact_name Is Nothing = False Then NewRow("clc_contact_name") = clc_contact_name
            If clc_project_leader_name Is Nothing = False Then NewRow("clc_project_leader_name") = clc_project_leader_name
            If clc_project_type_name Is Nothing = False Then NewRow("clc_project_type_name") = clc_project_type_name
            If clc_project_principle_name Is Nothing = False Then NewRow("clc_project_principle_name") = clc_project_principle_name
            If clc_project_name_full Is Nothing = False Then NewRow("clc_project_name_full") = clc_project_name_full
            If flag_use_tasks_for_time IsNot Nothing Then NewRow("flag_use_tasks_for_time") = flag_use_tasks_for_time
            If flag_inherit_job_code_phases IsNot Nothing Then NewRow("flag_inherit_job_code_phases") = flag_inherit_job_code_phases
            If flag_set_budget_by_percent Is Nothing = False Then NewRow("flag_set_budget_by_percent") = flag_set_budget_by_percent
            If user_total_budget_fees IsNot Nothing Then NewRow("user_total_budget_fees") = user_total_budget_fees
            If flag_set_rate IsNot Nothing Then NewRow("flag_set_rate") = flag_set_rate
            If folder Is Nothing = False Then NewRow("folder") = folder
            If clc_slip_status_icon Is Nothing = False Then NewRow("clc_slip_status_icon") = clc_slip_status_icon
            If flag_slips_unbilled IsNot Nothing Then NewRow("flag_slips_unbilled") = flag_slips_unbilled
            If flag_slips_unapproved IsNot Nothing Then NewRow("flag_slips_unapproved") = flag_slips_unapproved
            If flag_slips_onhold IsNot Nothing Then NewRow("flag_slips_onhold") = flag_slips_onhold
            If clc_inv_mthd Is Nothing = False Then NewRow("clc_inv_mthd") = clc_inv_mthd
            If flag_slips_incomplete IsNot Nothing Then NewRow("flag_slips_incomplete") = flag_slips_incomplete
            If quickview_type Is Nothing = False Then NewRow("quickview_type") = quickview_type
            If quickview_services Is Nothing = False Then NewRow("quickview_services") = quickview_services
            If department Is Nothing = False Then NewRow("department") = department
            If project_type_display Is Nothing = False Then NewRow("project_type_display") = project_type_display
            If clc_code_t_act_fees IsNot Nothing Then NewRow("clc_code_t_act_fees") = clc_code_t_act_fees
            If clc_code_t_act_hrs IsNot Nothing Then NewRow("clc_code_t_act_hrs") = clc_code_t_act_hrs
            If clc_code_t_act_fees_add IsNot Nothing Then NewRow("clc_code_t_act_fees_add") = clc_code_t_act_fees_add
            If clc_code_t_act_hrs_add IsNot Nothing Then NewRow("clc_code_t_act_hrs_add") = clc_code_t_act_hrs_add
            If clc_code_t_act_prcntg IsNot Nothing Then NewRow("clc_code_t_act_prcntg") = clc_code_t_act_prcntg
            If clc_code_t_act_prcntg_add IsNot Nothing Then NewRow("clc_code_t_act_prcntg_add") = clc_code_t_act_prcntg_add
            If clc_code_t_act_rate IsNot Nothing Then NewRow("clc_code_t_act_rate") = clc_code_t_act_rate
            If clc_code_tot_act_rate_add IsNot Nothing Then NewRow("clc_code_tot_act_rate_add") = clc_code_tot_act_rate_add
            If clc_code_t_bgt_fees_fix IsNot Nothing Then NewRow("clc_code_t_bgt_fees_fix") = clc_code_t_bgt_fees_fix
            If clc_code_t_bdgt_hrs IsNot Nothing Then NewRow("clc_code_t_bdgt_hrs") = clc_code_t_bdgt_hrs
            If clc_code_t_bdgt_fees_fix_add IsNot Nothing Then NewRow("clc_code_t_bdgt_fees_fix_add") = clc_code_t_bdgt_fees_fix_add
            If clc_code_t_bdgt_hrs_add IsNot Nothing Then NewRow("clc_code_t_bdgt_hrs_add") = clc_code_t_bdgt_hrs_add
            If clc_code_t_bgt_rate IsNot Nothing Then NewRow("clc_code_t_bgt_rate") = clc_code_t_bgt_rate
            If clc_code_t_bdgt_rate_add IsNot Nothing Then NewRow("clc_code_t_bdgt_rate_add") = clc_code_t_bdgt_rate_add
            If clc_code_t_inv_fees IsNot Nothing Then NewRow("clc_code_t_inv_fees") = clc_code_t_inv_fees
            If clc_code_t_inv_hrs IsNot Nothing Then NewRow("clc_code_t_inv_hrs") = clc_code_t_inv_hrs
            If clc_code_t_inv_fees_add IsNot Nothing Then NewRow("clc_code_t_inv_fees_add") = clc_code_t_inv_fees_add
            If clc_code_t_inv_hrs_add IsNot Nothing Then NewRow("clc_code_t_inv_hrs_add") = clc_code_t_inv_hrs_add
            If clc_code_t_inv_prcnt IsNot Nothing Then NewRow("clc_code_t_inv_prcnt") = clc_code_t_inv_prcnt
            If clc_code_t_inv_prcnt_add IsNot Nothing Then NewRow("clc_code_t_inv_prcnt_add") = clc_code_t_inv_prcnt_add
            If clc_code_t_inv_remng IsNot Nothing Then NewRow("clc_code_t_inv_remng") = clc_code_t_inv_remng
            If clc_code_t_inv_remng_add IsNot Nothing Then NewRow("clc_code_t_inv_remng_add") = clc_code_t_inv_remng_add
            If clc_flag_draft_invoice_exists IsNot Nothing Then NewRow("clc_flag_draft_invoice_exists") = clc_flag_draft_invoice_exists
            If clc_inv_t_bill_fees IsNot Nothing Then NewRow("clc_inv_t_bill_fees") = clc_inv_t_bill_fees
            If clc_inv_t_bill_prcnt IsNot Nothing Then NewRow("clc_inv_t_bill_prcnt") = clc_inv_t_bill_prcnt
            If clc_phase_t_act_fees IsNot Nothing Then NewRow("clc_phase_t_act_fees") = clc_phase_t_act_fees
            If clc_phase_t_act_hrs IsNot Nothing Then NewRow("clc_phase_t_act_hrs") = clc_phase_t_act_hrs
            If clc_phase_t_act_prcnt IsNot Nothing Then NewRow("clc_phase_t_act_prcnt") = clc_phase_t_act_prcnt
            If clc_phase_t_act_rate IsNot Nothing Then NewRow("clc_phase_t_act_rate") = clc_phase_t_act_rate
            If clc_t_prcnt_phase_compl IsNot Nothing Then NewRow("clc_t_prcnt_phase_compl") = clc_t_prcnt_phase_compl
            If clc_phase_t_bgt_fees_fix IsNot Nothing Then NewRow("clc_phase_t_bgt_fees_fix") = clc_phase_t_bgt_fees_fix
            If clc_phase_t_bgt_fees_hrly IsNot Nothing Then NewRow("clc_phase_t_bgt_fees_hrly") = clc_phase_t_bgt_fees_hrly
            If clc_phase_t_bgt_fees_t IsNot Nothing Then NewRow("clc_phase_t_bgt_fees_t") = clc_phase_t_bgt_fees_t
            If clc_phase_t_bgt_hrs IsNot Nothing Then NewRow("clc_phase_t_bgt_hrs") = clc_phase_t_bgt_hrs
            If clc_phase_t_bgt_prcnt IsNot Nothing Then NewRow("clc_phase_t_bgt_prcnt") = clc_phase_t_bgt_prcnt
            If clc_phase_t_bdgt_rate IsNot Nothing Then NewRow("clc_phase_t_bdgt_rate") = clc_phase_t_bdgt_rate
            If clc_phase_t_inv_fees_fix IsNot Nothing Then NewRow("clc_phase_t_inv_fees_fix") = clc_phase_t_inv_fees_fix
            If clc_phase_t_inv_fees_hrly IsNot Nothing Then NewRow("clc_phase_t_inv_fees_hrly") = clc_phase_t_inv_fees_hrly
            If clc_phase_t_inv_fees_remng IsNot Nothing Then NewRow("clc_phase_t_inv_fees_remng") = clc_phase_t_inv_fees_remng
            If clc_phase_t_inv_fees_remng_fix IsNot Nothing Then NewRow("clc_phase_t_inv_fees_remng_fix") = clc_phase_t_inv_fees_remng_fix
            If clc_phase_t_inv_fees_t IsNot Nothing Then NewRow("clc_phase_t_inv_fees_t") = clc_phase_t_inv_fees_t
            If clc_phase_t_inv_prcnt IsNot Nothing Then NewRow("clc_phase_t_inv_prcnt") = clc_phase_t_inv_prcnt
            If clc_project_retainer_balance IsNot Nothing Then NewRow("clc_project_retainer_balance") = clc_project_retainer_balance
            If clc_t_cost IsNot Nothing Then NewRow("clc_t_cost") = clc_t_cost
            If clc_t_invoiced IsNot Nothing Then NewRow("clc_t_invoiced") = clc_t_invoiced
            If clc_t_net IsNot Nothing Then NewRow("clc_t_net") = clc_t_net
            If clc_t_profit_accrued IsNot Nothing Then NewRow("clc_t_profit_accrued") = clc_t_profit_accrued
            If clc_t_profit_cash IsNot Nothing Then NewRow("clc_t_profit_cash") = clc_t_profit_cash
            If clc_t_profitability IsNot Nothing Then NewRow("clc_t_profitability") = clc_t_profitability
            If clc_last_inv_amnt IsNot Nothing Then NewRow("clc_last_inv_amnt") = clc_last_inv_amnt
            If clc_last_inv_date <> Nothing Then NewRow("clc_last_inv_date") = clc_last_inv_date
            If clc_t_paid IsNot Nothing Then NewRow("clc_t_paid") = clc_t_paid
            If clc_t_project_balance IsNot Nothing Then NewRow("clc_t_project_balance") = clc_t_project_balance
            If clc_phase_t_act_fees_cap IsNot Nothing Then NewRow("clc_phase_t_act_fees_cap") = clc_phase_t_act_fees_cap
            If clc_phase_t_act_hrs_cap IsNot Nothing Then NewRow("clc_phase_t_act_hrs_cap") = clc_phase_t_act_hrs_cap
            If clc_phase_t_act_prcnt_cap IsNot Nothing Then NewRow("clc_phase_t_act_prcnt_cap") = clc_phase_t_act_prcnt_cap
            If clc_phase_t_act_rate_cap IsNot Nothing Then NewRow("clc_phase_t_act_rate_cap") = clc_phase_t_act_rate_cap
            If qb_job_name Is Nothing = False Then NewRow("qb_job_name") = qb_job_name
            If project_folder_path Is Nothing = False Then NewRow("project_folder_path") = project_folder_path
            If clc_phase_t_bdgt_prcnt_fix IsNot Nothing Then NewRow("clc_phase_t_bdgt_prcnt_fix") = clc_phase_t_bdgt_prcnt_fix
            If clc_t_credit IsNot Nothing Then NewRow("clc_t_credit") = clc_t_credit
            If clc_phase_t_act_prcnt_t IsNot Nothing Then NewRow("clc_phase_t_act_prcnt_t") = clc_phase_t_act_prcnt_t
            If clc_phase_t_act_hrs_t IsNot Nothing Then NewRow("clc_phase_t_act_hrs_t") = clc_phase_t_act_hrs_t
            If clc_phase_t_act_rate_t IsNot Nothing Then NewRow("clc_phase_t_act_rate_t") = clc_phase_t_act_rate_t
            If clc_phase_t_act_fees_t IsNot Nothing Then NewRow("clc_phase_t_act_fees_t") = clc_phase_t_act_fees_t
            If clc_phase_t_exps IsNot Nothing Then NewRow("clc_phase_t_exps") = clc_phase_t_exps
            If qblinkid Is Nothing = False Then NewRow("qblinkid") = qblinkid
            If clc_phase_t_inv_prcnt_fix IsNot Nothing Then NewRow("clc_phase_t_inv_prcnt_fix") = clc_phase_t_inv_prcnt_fix
            If invoice_output IsNot Nothing Then NewRow("invoice_output") = invoice_output
            If flag_use_estimated_progress IsNot Nothing Then NewRow("flag_use_estimated_progress") = flag_use_estimated_progress
            NewRow.EndEdit()
            _ds_project.Tables(0).Rows.Add(NewRow)
            ' Update sends the single added row through the INSERT command the builder generated.
            _da_project.Update(_ds_project)

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Loads the row by id, writes the properties that hold a value, and saves through the
    ''' builder's UPDATE. There is no Try here, so apart from the False returned for a missing row,
    ''' database errors reach the caller as exceptions.
    ''' </summary>
    Public Function Update_project(ByVal p_id As Guid, Optional ByVal isRequestFromProject As Boolean = False) As Boolean
        'PURPOSE: Updates the project row with the given project id
        ' Note: Only members that hold a value are written; leader, originator and
        ' principle are cleared when the request comes from the project page.
        'INPUT   : p_id - project id
        'RETURNS : True if successful, False otherwise

        _da_project = New SqlClient.SqlDataAdapter("SELECT * " & _
        "FROM project WHERE project_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))

        _ds_project = New DataSet
        _da_project.Fill(_ds_project)
        ' The builder derives its UPDATE, including the WHERE on the key, from this SELECT *, so
        ' the project table needs a primary key for the save to work.
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_project)

        If _ds_project.Tables(0).Rows.Count = 0 Then Return False

        Dim EditRow As DataRow
        EditRow = _ds_project.Tables(0).Rows(0)

        EditRow.BeginEdit()
        If project_name Is Nothing = False Then EditRow("project_name") = project_name
        ' Example: with isRequestFromProject True and project_leader_id left as Guid.Empty, the
        ' stored leader becomes NULL; with False it keeps its current value. originator_id and
        ' principle_id follow the same rule, and no other column is ever cleared.
        If project_leader_id <> Nothing Then
            EditRow("project_leader_id") = project_leader_id
        Else
            If isRequestFromProject Then
                EditRow("project_leader_id") = DBNull.Value
            End If
        End If
        If contact_id <> Nothing Then EditRow("contact_id") = contact_id
        If status Is Nothing = False Then EditRow("status") = status
        If project_number Is Nothing = False Then EditRow("project_number") = project_number
        ' The row was selected by p_id, so giving project_id a different value here changes the
        ' key of the saved row.
        If project_id <> Nothing Then EditRow("project_id") = project_id
        If ol_client_id IsNot Nothing Then EditRow("ol_client_id") = ol_client_id
        If color Is Nothing = False Then EditRow("color") = color
        If create_date <> Nothing Then EditRow("create_date") = create_date
        If modify_date <> Nothing Then EditRow("modify_date") = modify_date
        If flag_internal IsNot Nothing Then EditRow("flag_internal") = flag_internal
        If originator_id <> Nothing Then
            EditRow("originator_id") = originator_id
        Else
            If isRequestFromProject Then
                EditRow("originator_id") = DBNull.Value
            End If
        End If
        If principle_id <> Nothing Then
            EditRow("principle_id") = principle_id
        Else
            If isRequestFromProject Then
                EditRow("principle_id") = DBNull.Value
            End If
        End If
        If flag_published IsNot Nothing Then EditRow("flag_published") = flag_published
        If flag_rfp IsNot Nothing Then EditRow("flag_rfp") = flag_rfp
        If flag_selected_project IsNot Nothing Then EditRow("flag_selected_project") = flag_selected_project
        If flag_slip_approval IsNot Nothing Then EditRow("flag_slip_approval") = flag_slip_approval
        If sequence_nr IsNot Nothing Then EditRow("sequence_nr") = sequence_nr
        If clc_category Is Nothing = False Then EditRow("clc_category") = clc_category
        If flag_billable IsNot Nothing Then EditRow("flag_billable") = flag_billable
        If created_by_id <> Nothing Then EditRow("created_by_id") = created_by_id
        If modified_by_id <> Nothing Then EditRow("modified_by_id") = modified_by_id
        If project_type_id <> Nothing Then EditRow("project_type_id") = project_type_id
        If clc_contact_name Is Nothing = False Then EditRow("clc_contact_name") = clc_contact_name
        If clc_project_leader_name Is Nothing = False Then EditRow("clc_project_leader_name") = clc_project_leader_name
        If clc_project_type_name Is Nothing = False Then EditRow("clc_project_type_name") = clc_project_type_name
        If clc_project_principle_name Is Nothing = False Then EditRow("clc_project_principle_name") = clc_project_principle_name
        If clc_project_name_full Is Nothing = False Then EditRow("clc_project_name_full") = clc_project_name_full
        If flag_use_tasks_for_time IsNot Nothing Then EditRow("flag_use_tasks_for_time") = flag_use_tasks_for_time
        If flag_inherit_job_code_phases IsNot Nothing Then EditRow("flag_inherit_job_code_phases") = flag_inherit_job_code_phases
        If flag_set_budget_by_percent Is Nothing = False Then EditRow("flag_set_budget_by_percent") = flag_set_budget_by_percent
        If user_total_budget_fees IsNot Nothing Then EditRow("user_total_budget_fees") = user_total_budget_fees
        If flag_set_rate IsNot Nothing Then EditRow("flag_set_rate") = flag_set_rate
        If folder Is Nothing = False Then EditRow("folder") = folder
        If clc_slip_status_icon Is Nothing = False Then EditRow("clc_slip_status_icon") = clc_slip_status_icon
        If flag_slips_unbilled IsNot Nothing Then EditRow("flag_slips_unbilled") = flag_slips_unbilled
        If flag_slips_unapproved IsNot Nothing Then EditRow("flag_slips_unapproved") = flag_slips_unapproved
        If flag_slips_onhold IsNot Nothing Then EditRow("flag_slips_onhold") = flag_slips_onhold
        If clc_inv_mthd Is Nothing = False Then EditRow("clc_inv_mthd") = clc_inv_mthd
        If flag_slips_incomplete IsNot Nothing Then EditRow("flag_slips_incomplete") = flag_slips_incomplete
        If quickview_type Is Nothing = False Then EditRow("quickview_type") = quickview_type
        If quickview_services Is Nothing = False Then EditRow("quickview_services") = quickview_services
        If department Is Nothing = False Then EditRow("department") = department
        If project_type_display Is Nothing = False Then EditRow("project_type_display") = project_type_display
        If clc_code_t_act_fees IsNot Nothing Then EditRow("clc_code_t_act_fees") = clc_code_t_act_fees
        If clc_code_t_act_hrs IsNot Nothing Then EditRow("clc_code_t_act_hrs") = clc_code_t_act_hrs
        If clc_code_t_act_fees_add IsNot Nothing Then EditRow("clc_code_t_act_fees_add") = clc_code_t_act_fees_add
        If clc_code_t_act_hrs_add IsNot Nothing Then EditRow("clc_code_t_act_hrs_add") = clc_code_t_act_hrs_add
        If clc_code_t_act_prcntg IsNot Nothing Then EditRow("clc_code_t_act_prcntg") = clc_code_t_act_prcntg
        If clc_code_t_act_prcntg_add IsNot Nothing Then EditRow("clc_code_t_act_prcntg_add") = clc_code_t_act_prcntg_add
        If clc_code_t_act_rate IsNot Nothing Then EditRow("clc_code_t_act_rate") = clc_code_t_act_rate
        If clc_code_tot_act_rate_add IsNot Nothing Then EditRow("clc_code_tot_act_rate_add") = clc_code_tot_act_rate_add
        If clc_code_t_bgt_fees_fix IsNot Nothing Then EditRow("clc_code_t_bgt_fees_fix") = clc_code_t_bgt_fees_fix
        If clc_code_t_bdgt_hrs IsNot Nothing Then EditRow("clc_code_t_bdgt_hrs") = clc_code_t_bdgt_hrs
        If clc_code_t_bdgt_fees_fix_add IsNot Nothing Then EditRow("clc_code_t_bdgt_fees_fix_add") = clc_code_t_bdgt_fees_fix_add
        If clc_code_t_bdgt_hrs_add IsNot Nothing Then EditRow("clc_code_t_bdgt_hrs_add") = clc_code_t_bdgt_hrs_add
        If clc_code_t_bgt_rate IsNot Nothing Then EditRow("clc_code_t_bgt_rate") = clc_code_t_bgt_rate
        If clc_code_t_bdgt_rate_add IsNot Nothing Then EditRow("clc_code_t_bdgt_rate_add") = clc_code_t_bdgt_rate_add
        If clc_code_t_inv_fees IsNot Nothing Then EditRow("clc_code_t_inv_fees") = clc_code_t_inv_fees
        If clc_code_t_inv_hrs IsNot Nothing Then EditRow("clc_code_t_inv_hrs") = clc_code_t_inv_hrs
        If clc_code_t_inv_fees_add IsNot Nothing Then EditRow("clc_code_t_inv_fees_add") = clc_code_t_inv_fees_add
        If clc_code_t_inv_hrs_add IsNot Nothing Then EditRow("clc_code_t_inv_hrs_add") = clc_code_t_inv_hrs_add
        If clc_code_t_inv_prcnt IsNot Nothing Then EditRow("clc_code_t_inv_prcnt") = clc_code_t_inv_prcnt
        If clc_code_t_inv_prcnt_add IsNot Nothing Then EditRow("clc_code_t_inv_prcnt_add") = clc_code_t_inv_prcnt_add
        If clc_code_t_inv_remng IsNot Nothing Then EditRow("clc_code_t_inv_remng") = clc_code_t_inv_remng
        If clc_code_t_inv_remng_add IsNot Nothing Then EditRow("clc_code_t_inv_remng_add") = clc_code_t_inv_remng_add
        If clc_flag_draft_invoice_exists IsNot Nothing Then EditRow("clc_flag_draft_invoice_exists") = clc_flag_draft_invoice_exists
        If clc_inv_t_bill_fees IsNot Nothing Then EditRow("clc_inv_t_bill_fees") = clc_inv_t_bill_fees
        If clc_inv_t_bill_prcnt IsNot Nothing Then EditRow("clc_inv_t_bill_prcnt") = clc_inv_t_bill_prcnt
        If clc_phase_t_act_fees IsNot Nothing Then EditRow("clc_phase_t_act_fees") = clc_phase_t_act_fees
        If clc_phase_t_act_hrs IsNot Nothing Then EditRow("clc_phase_t_act_hrs") = clc_phase_t_act_hrs
        If clc_phase_t_act_prcnt IsNot Nothing Then EditRow("clc_phase_t_act_prcnt") = clc_phase_t_act_prcnt
        If clc_phase_t_act_rate IsNot Nothing Then EditRow("clc_phase_t_act_rate") = clc_phase_t_act_rate
        If clc_t_prcnt_phase_compl IsNot Nothing Then EditRow("clc_t_prcnt_phase_compl") = clc_t_prcnt_phase_compl
        If clc_phase_t_bgt_fees_fix IsNot Nothing Then EditRow("clc_phase_t_bgt_fees_fix") = clc_phase_t_bgt_fees_fix
        If clc_phase_t_bgt_fees_hrly IsNot Nothing Then EditRow("clc_phase_t_bgt_fees_hrly") = clc_phase_t_bgt_fees_hrly
        If clc_phase_t_bgt_fees_t IsNot Nothing Then EditRow("clc_phase_t_bgt_fees_t") = clc_phase_t_bgt_fees_t
        If clc_phase_t_bgt_hrs IsNot Nothing Then EditRow("clc_phase_t_bgt_hrs") = clc_phase_t_bgt_hrs
        If clc_phase_t_bgt_prcnt IsNot Nothing Then EditRow("clc_phase_t_bgt_prcnt") = clc_phase_t_bgt_prcnt
        If clc_phase_t_bdgt_rate IsNot Nothing Then EditRow("clc_phase_t_bdgt_rate") = clc_phase_t_bdgt_rate
        If clc_phase_t_inv_fees_fix IsNot Nothing Then EditRow("clc_phase_t_inv_fees_fix") = clc_phase_t_inv_fees_fix
        If clc_phase_t_inv_fees_hrly IsNot Nothing Then EditRow("clc_phase_t_inv_fees_hrly") = clc_phase_t_inv_fees_hrly
        If clc_phase_t_inv_fees_remng IsNot Nothing Then EditRow("clc_phase_t_inv_fees_remng") = clc_phase_t_inv_fees_remng
        If clc_phase_t_inv_fees_remng_fix IsNot Nothing Then EditRow("clc_phase_t_inv_fees_remng_fix") = clc_phase_t_inv_fees_remng_fix
        If clc_phase_t_inv_fees_t IsNot Nothing Then EditRow("clc_phase_t_inv_fees_t") = clc_phase_t_inv_fees_t
        If clc_phase_t_inv_prcnt IsNot Nothing Then EditRow("clc_phase_t_inv_prcnt") = clc_phase_t_inv_prcnt
        If clc_project_retainer_balance IsNot Nothing Then EditRow("clc_project_retainer_balance") = clc_project_retainer_balance
        If clc_t_cost IsNot Nothing Then EditRow("clc_t_cost") = clc_t_cost
        If clc_t_invoiced IsNot Nothing Then EditRow("clc_t_invoiced") = clc_t_invoiced
        If clc_t_net IsNot Nothing Then EditRow("clc_t_net") = clc_t_net
        If clc_t_profit_accrued IsNot Nothing Then EditRow("clc_t_profit_accrued") = clc_t_profit_accrued
        If clc_t_profit_cash IsNot Nothing Then EditRow("clc_t_profit_cash") = clc_t_profit_cash
        If clc_t_profitability IsNot Nothing Then EditRow("clc_t_profitability") = clc_t_profitability
        If clc_last_inv_amnt IsNot Nothing Then EditRow("clc_last_inv_amnt") = clc_last_inv_amnt
        If clc_last_inv_date <> Nothing Then EditRow("clc_last_inv_date") = clc_last_inv_date
        If clc_t_paid IsNot Nothing Then EditRow("clc_t_paid") = clc_t_paid
        If clc_t_project_balance IsNot Nothing Then EditRow("clc_t_project_balance") = clc_t_project_balance
        If clc_phase_t_act_fees_cap IsNot Nothing Then EditRow("clc_phase_t_act_fees_cap") = clc_phase_t_act_fees_cap
        If clc_phase_t_act_hrs_cap IsNot Nothing Then EditRow("clc_phase_t_act_hrs_cap") = clc_phase_t_act_hrs_cap
        If clc_phase_t_act_prcnt_cap IsNot Nothing Then EditRow("clc_phase_t_act_prcnt_cap") = clc_phase_t_act_prcnt_cap
        If clc_phase_t_act_rate_cap IsNot Nothing Then EditRow("clc_phase_t_act_rate_cap") = clc_phase_t_act_rate_cap
        If qb_job_name Is Nothing = False Then EditRow("qb_job_name") = qb_job_name
        If project_folder_path Is Nothing = False Then EditRow("project_folder_path") = project_folder_path
        If clc_phase_t_bdgt_prcnt_fix IsNot Nothing Then EditRow("clc_phase_t_bdgt_prcnt_fix") = clc_phase_t_bdgt_prcnt_fix
        If clc_t_credit IsNot Nothing Then EditRow("clc_t_credit") = clc_t_credit
        If clc_phase_t_act_prcnt_t IsNot Nothing Then EditRow("clc_phase_t_act_prcnt_t") = clc_phase_t_act_prcnt_t
        If clc_phase_t_act_hrs_t IsNot Nothing Then EditRow("clc_phase_t_act_hrs_t") = clc_phase_t_act_hrs_t
        If clc_phase_t_act_rate_t IsNot Nothing Then EditRow("clc_phase_t_act_rate_t") = clc_phase_t_act_rate_t
        If clc_phase_t_act_fees_t IsNot Nothing Then EditRow("clc_phase_t_act_fees_t") = clc_phase_t_act_fees_t
        If clc_phase_t_exps IsNot Nothing Then EditRow("clc_phase_t_exps") = clc_phase_t_exps
        If qblinkid Is Nothing = False Then EditRow("qblinkid") = qblinkid
        If clc_phase_t_inv_prcnt_fix IsNot Nothing Then EditRow("clc_phase_t_inv_prcnt_fix") = clc_phase_t_inv_prcnt_fix
        If invoice_output IsNot Nothing Then EditRow("invoice_output") = invoice_output
        If flag_use_estimated_progress IsNot Nothing Then EditRow("flag_use_estimated_progress") = flag_use_estimated_progress
        EditRow.EndEdit()
        ' Sends the edited row through the UPDATE command the builder generated; Return True
        ' follows only if that call did not throw.
        _da_project.Update(_ds_project)
        Return True
    End Function
    ''' <summary>
    ''' Deletes only the project row itself; child tables are handled by gf_DeleteAllProject. The
    ''' result is True when the SQLNative helper returns a nonzero value for the statement.
    ''' </summary>
    Public Function Delete_project(ByVal p_id As Guid) As Boolean
        'PURPOSE: Deletes the project row with the given project id
        'Note: This function simply constructs the SQL statement and uses the ExecuteSql 
        'function to hit the database.
        'INPUT  : p_id - project id
        'RETURNS: True if delete was successful, False otherwise
        Dim SQLHelper As SQLNative
        Dim strDeleteCmd As String = "DELETE FROM project WHERE project_id = '" & p_id.ToString & "';"

        SQLHelper = New SQLNative

        'Delete the project from the database and return the result.
        Return SQLHelper.ExecuteSql(strDeleteCmd, False) <> 0
    End Function
    ''' <summary>
    ''' Refuses deletion when the project has any time_expense, transaction_table or invoice row,
    ''' checking in that order and stopping at the first hit. Otherwise it stores the id under
    ''' session key 'projecttobedeletedID' and returns True; it does not delete anything itself.
    ''' </summary>
    Public Shared Function gf_DeleteAllProjectDetails(ByVal projectId As Guid) As Boolean

        Using conn As New SqlClient.SqlConnection(New SQLNative().ConnectionString)
            Dim sql As String

            sql = "SELECT COUNT(project_id)FROM time_expense WHERE project_id='" & projectId.ToString & "'"
            sql = mdlData.gf_ExecuteQueryScalar(sql, HttpContext.Current.Session("cnGlobal"))

            ' COUNT never returns NULL, so the scalar text is a number whenever the query succeeds
            ' and CInt can convert it.
            If CInt(sql) > 0 Then
                Return False
            End If

            sql = "SELECT COUNT(project_id)FROM transaction_table WHERE project_id='" & projectId.ToString & "'"
            sql = mdlData.gf_ExecuteQueryScalar(sql, HttpContext.Current.Session("cnGlobal"))

            If CInt(sql) > 0 Then
                Return False
            End If

            sql = "SELECT COUNT(project_id)FROM invoice WHERE project_id='" & projectId.ToString & "'"
            sql = mdlData.gf_ExecuteQueryScalar(sql, HttpContext.Current.Session("cnGlobal"))

            If CInt(sql) > 0 Then
                Return False
            End If
            HttpContext.Current.Session("projecttobedeletedID") = projectId

            Return True

        End Using

    End Function
    ''' <summary>
    ''' Deletes the project's data from every table that has a project_id column, then sweeps
    ''' records left without a project link. It runs statement by statement with no transaction; an
    ''' exception stops it, returns False and keeps whatever was already deleted.
    ''' </summary>
    Public Shared Function gf_DeleteAllProject(ByVal projectId As Guid) As Boolean
        Try
            Dim sql As String
            ' information_schema.columns lists views as well as base tables, and the tables come
            ' back in whatever order the server returns them.
            sql = "SELECT TABLE_NAME FROM information_schema.columns WHERE column_name='project_id';"
            'get the table name in the db where project_id column exist.
            Dim dt As New DataTable
            dt = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), sql)

            'Delete from each table the informations related to a certain project deleted.
            For row As Integer = 0 To dt.Rows.Count - 1

                sql = "DELETE FROM " & dt.Rows(row).Item("TABLE_NAME") & " WHERE project_id = '" & projectId.ToString & "';"

                ' This SqlCommand runs directly on the session connection, so that connection must
                ' already be open; ExecuteNonQuery does not open it.
                Dim cmd As New SqlClient.SqlCommand(sql, HttpContext.Current.Session("cnGlobal"))

                cmd.ExecuteNonQuery()

            Next row

            'Delete from each table all the records that may have been in a project even
            'if they don't have data from same project, where no relation exist in db between the tables.
            sql = "DELETE FROM note WHERE note_id NOT IN(SELECT note_id FROM note_project);"
            ' The orphan sweeps run in dependency order: notes with no note_project link go first,
            ' then note_contact rows whose note is gone. Drawings, submittals and RFIs follow the
            ' same pair pattern. These sweeps are not limited to this project, so they also remove
            ' such orphans belonging to any other project.
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sql)

            sql = "DELETE FROM note_contact WHERE note_id NOT IN(SELECT note_id FROM note);"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sql)

            sql = "DELETE FROM drawing WHERE drawing_id NOT IN(SELECT drawing_id FROM drawing_project);"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sql)

            sql = "DELETE FROM drawing_contact WHERE drawing_id NOT IN(SELECT drawing_id FROM drawing);"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sql)

            sql = "DELETE FROM submittal WHERE submittal_id NOT IN(SELECT submittal_id FROM submittal_project);"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sql)

            sql = "DELETE FROM submittal_contact WHERE submittal_id NOT IN(SELECT submittal_id FROM submittal);"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sql)

            sql = "DELETE FROM rfi WHERE rfi_id NOT IN(SELECT rfi_id FROM rfi_project);"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sql)

            sql = "DELETE FROM rfi_contact WHERE rfi_id NOT IN(SELECT rfi_id FROM rfi);"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sql)

            ' document_contact rows are removed before the documents, because the subquery needs
            ' the document rows to find them.
            sql = "DELETE FROM  document_contact WHERE document_id IN(SELECT document_id from document where clc_project_id='" & projectId.ToString() & "');"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sql)

            sql = "DELETE FROM document WHERE clc_project_id='" & projectId.ToString() & "';"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sql)

            ' Last, task types whose phase no longer exists are removed; the LEFT JOIN combined
            ' with PP.project_phase_id IS NULL selects exactly those.
            sql = "DELETE FROM project_task_type WHERE project_task_type_id IN( SELECT project_task_type_id FROM project_task_type P LEFT JOIN project_phase PP ON P.project_phase_id = PP.project_phase_id WHERE PP.project_phase_id IS NULL)"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sql)

            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Prefix search over seven project columns. Each column is queried separately with LIKE
    ''' N'text%', matching rows are pooled, and projects that matched several columns are collapsed
    ''' to one row. Returns an empty table with the project schema when nothing matches, and Nothing
    ''' on any error. A % or _ in the search text acts as a LIKE wildcard.
    ''' </summary>
    Public Shared Function gf_ProjectQuickSearch(ByVal projectId As String, ByVal pSearchString As String) As DataTable
        Try
            Dim sql As String
            Dim SearchFields() As String = {"project_number", "project_name", "clc_contact_name", "clc_project_leader_name", "project_type_display", "clc_project_type_name", "status"}
            Dim returnDT As DataTable
            Dim returnList As List(Of DataRow) = New List(Of DataRow)
            Dim existingDT As DataTable = New DataTable
            For i As Integer = 0 To SearchFields.Count - 1
                sql = "SELECT * FROM project  WHERE " & SearchFields(i) & " LIKE N'" & Replace(pSearchString, "'", "''") & "%';"
                existingDT = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), sql)
                If existingDT IsNot Nothing AndAlso existingDT.Rows.Count > 0 Then
                    ' OfType(Of DataRow) turns the untyped Rows collection into typed rows for the
                    ' list.
                    returnList.AddRange(existingDT.Rows.OfType(Of Data.DataRow))
                Else
                    Continue For
                End If
            Next
            If returnList.ToList().Count > 0 Then
                ' CopyToDataTable builds a table from the pooled rows, and ToTable(True) keeps
                ' only distinct rows, comparing every column. Example: a project whose number and
                ' name both start with the text appears twice in returnList and once in the
                ' result.
                existingDT = returnList.CopyToDataTable()
                existingDT = existingDT.DefaultView.ToTable(True)
                returnDT = existingDT
            Else
                ' WHERE 1=2 returns only the column schema, so callers get an empty table rather
                ' than Nothing.
                sql = "SELECT * FROM project  WHERE 1=2;"
                existingDT = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), sql)
                returnDT = existingDT
            End If
            Return returnDT
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Reads the listed columns of one project on a connection that the caller owns and has opened.
    ''' With contactid set, the row must belong to that contact; otherwise it must belong to
    ''' olclientID. Column names are joined into the SELECT as given, so each must be a project
    ''' column or an expression valid with alias I.
    ''' </summary>
    Public Shared Function gf_GetProjectColumnValue(ByVal selectcolumnlist As List(Of String),
                                       ByVal projectid As Guid, ByVal olclientID As Short,
                                       ByVal contactid As Guid?, ByVal _con As SqlClient.SqlConnection) As DataTable
        Dim daProjectMaster As SqlClient.SqlDataAdapter
        Dim cmd As SqlClient.SqlCommand = _con.CreateCommand()

        With cmd
            .CommandText = "SELECT " & String.Join(",", selectcolumnlist.ToArray()) & _
                                     "       FROM  project I " & _
                                     " WHERE  I.project_id = @project_id AND " & If(contactid.HasValue,
                                                                                    "I.contact_id =@contact_id",
                                                                                    " I.ol_client_id = @ol_client_id  ")


            .CommandType = CommandType.Text
            .Transaction = Nothing
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@project_id", SqlDbType.UniqueIdentifier)).Value = projectid

            ' The parameter added here matches the condition chosen in the WHERE text above, since
            ' both test contactid for a value.
            If contactid Is Nothing Then
                .Parameters.Add(New SqlClient.SqlParameter("@ol_client_id", SqlDbType.Int)).Value = olclientID

            Else
                .Parameters.Add(New SqlClient.SqlParameter("@contact_id", SqlDbType.UniqueIdentifier)).Value = contactid

            End If

        End With

        Dim tblProjectMaster As New DataTable("project _total")
        daProjectMaster = New SqlClient.SqlDataAdapter(cmd)
        daProjectMaster.Fill(tblProjectMaster)
        Return tblProjectMaster

    End Function

    ''' <summary>
    ''' Sums the money received on a project, each item rounded to 2 places: payments, overpayments,
    ''' credits, and retainer items paid from the retainer that are not retainer refunds. Refunds
    ''' are subtracted only when the first query's overpayment-minus-refund figure is zero or
    ''' positive. Returns 0 when no item qualifies.
    ''' </summary>
    Public Shared Function gf_ProjectTotalPaid(ByVal projectid As Guid, ByVal olclientID As Short) As Decimal
        Using conn As New SqlClient.SqlConnection(New SQLNative().ConnectionString)
            If conn.State <> ConnectionState.Open Then conn.Open()
            Dim cmd As SqlClient.SqlCommand = conn.CreateCommand()
            ' SUM over a CASE without ELSE ignores non-matching rows, and subtracting NULL gives
            ' NULL, so REM is NULL whenever overpayments or refunds are absent.
            cmd.CommandText = "SELECT SUM(CASE WHEN T.trans_type = 'Overpayment' THEN T.amount END) - SUM(CASE WHEN T.trans_type = 'Refund' THEN T.amount END) AS REM FROM [transaction_items] T WHERE T.project_id = @project_id AND T.ol_client_id = @ol_client_id"
            cmd.Parameters.Add(New SqlClient.SqlParameter("@project_id", SqlDbType.UniqueIdentifier)).Value = projectid
            cmd.Parameters.Add(New SqlClient.SqlParameter("@ol_client_id", SqlDbType.Int)).Value = olclientID
            cmd.Transaction = Nothing

            Dim valueAdded = cmd.ExecuteScalar().ToString()

            ' valueAdded is a String. A NULL result becomes '' and then 0, a numeric 0 becomes 1,
            ' and any other number is kept. Example: overpayments of 100 and refunds of 30 give
            ' 70, so refunds are counted; overpayments of 30 and refunds of 100 give -70, so they
            ' are not; with no overpayments the result is NULL, then 0, so they are not either.
            If Not IsNumeric(valueAdded) Then
                valueAdded = 0
            ElseIf valueAdded = 0 Then
                valueAdded = 1

            End If
            cmd.CommandText = "SELECT    SUM   ( ROUND( CASE  WHEN T.trans_type = 'Payment' THEN T.amount " & _
             " WHEN T.trans_type = 'Overpayment' THEN T.amount " & _
             " WHEN T.trans_type = 'Credit' THEN T.amount "
            ' When this WHEN is left out, refund rows fall through to ELSE NULL and SUM skips
            ' them.
            If valueAdded > 0 Then
                cmd.CommandText += " WHEN T.trans_type = 'Refund' THEN T.amount * -1 "
            End If
            cmd.CommandText += " WHEN T.trans_type = 'Retainer' AND T1.flag_payment_from_retainer = 1  AND (t.flag_retainer_refund IS NULL OR t.flag_retainer_refund = 0) THEN T.amount  ELSE NULL  END,2)) AS 'Payment' FROM [transaction_items] T LEFT JOIN [transaction_table] t1 ON t.trans_id = t1.trans_id WHERE  T.project_id = @project_id AND T.ol_client_id = @ol_client_id"
            cmd.CommandType = CommandType.Text
            cmd.Transaction = Nothing
            Dim total As Object

            total = cmd.ExecuteScalar

            ' Concatenating a DBNull sum with "" gives an empty string, so a project with no
            ' matching items returns Decimal.Zero.
            If total & "" <> "" Then
                Return Decimal.Parse(total.ToString())
            Else
                Return Decimal.Zero
            End If
        End Using

    End Function
    ''' <summary>
    ''' Totals the project's invoice amounts for the client, each rounded to 2 places. When
    ''' is_finalized is True it counts only invoices with flag_finalized 1, otherwise only those
    ''' with flag_finalized 0; rows where the flag is NULL match neither. Returns 0 when no invoice
    ''' matches.
    ''' </summary>
    Public Shared Function gf_ProjectTotalInvoiced(ByVal projectid As Guid, ByVal olclientID As Short, ByVal is_finalized As Boolean) As Decimal
        Using conn As New SqlClient.SqlConnection(New SQLNative().ConnectionString)
            If conn.State <> ConnectionState.Open Then conn.Open()

            Dim cmd As SqlClient.SqlCommand = conn.CreateCommand()

            With cmd
                .CommandText = "SELECT  SUM(ROUND( isnull( I.invoice_amount,0),2))  " & _
                                        "FROM " & vbTab & "invoice I " & _
                                        " WHERE  I.project_id = @project_id AND " & _
                                        " I.ol_client_id = @ol_client_id AND I.flag_finalized =@flag_finalized "
                .CommandType = CommandType.Text
                .Transaction = Nothing
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@project_id", SqlDbType.UniqueIdentifier)).Value = projectid
                .Parameters.Add(New SqlClient.SqlParameter("@ol_client_id", SqlDbType.Int)).Value = olclientID
                .Parameters.Add(New SqlClient.SqlParameter("@flag_finalized", SqlDbType.Int)).Value = If(is_finalized, 1, 0)
            End With

            Dim total As Object

            total = cmd.ExecuteScalar

            ' VB treats DBNull as an empty string in '&', so a NULL sum returns Decimal.Zero
            ' instead of failing in Decimal.Parse.
            If total & "" <> String.Empty Then
                Return Decimal.Parse(total.ToString())
            Else
                Return Decimal.Zero
            End If
        End Using

    End Function
    ''' <summary>
    ''' Finds the pref_project_types_id whose description exactly matches the display name. If
    ''' nothing is found, or the lookup throws, it returns the fixed id string given below.
    ''' </summary>
    Public Shared Function gfgetProjectType(ByVal projectDisplayName As String) As String
        Try
            Dim sql As String = "SELECT pref_project_types_id FROM pref_project_types where description='" & Replace(projectDisplayName, "'", "''") & "';"

            sql = gf_ExecuteQueryScalar(sql, HttpContext.Current.Session("cnGlobal"))
            If sql <> "" Then
                Return sql
            Else
                Return "00000001-0000-0000-0000-000000000000"
            End If
        Catch ex As Exception
            Return "00000001-0000-0000-0000-000000000000"
        End Try

    End Function
    ''' <summary>
    ''' Combines the time of day stored in one column with the date of _createDate. The SELECT is
    ''' built from the column, table and key names as given, and only _pid is quoted. Example: a
    ''' stored value at 14:30 and a _createDate that converts to some day at midnight return that
    ''' day at 14:30.
    ''' </summary>
    Public Shared Function gf_getCompleteDate(ByVal _columnName As String, ByVal _tableName As String, ByVal _searchby As String, ByVal _pid As String, ByVal _createDate As String) As Date
        Try
            Dim sql As String, obj As String
            sql = "SELECT " & _columnName & " FROM " & _tableName & " WHERE " & _searchby & "='" & Replace(_pid, "'", "''") & "';"
            obj = gf_ExecuteQueryScalar(sql, HttpContext.Current.Session("cnGlobal"))
            ' When the lookup returns an empty string, the method leaves the If without a Return
            ' and yields the default Date, which equals Date.MinValue, the same result as the
            ' exception path.
            If obj <> "" Then
                Dim status_modify_date = Date.Parse(obj)
                ' _createDate is a String, so a blank value is replaced with DateTime.Now as text,
                ' which AOCulture.gf_ConvertToSystemDate then receives.
                If _createDate = "" Then _createDate = DateTime.Now
                Dim temp_date As Date = AOCulture.gf_ConvertToSystemDate(_createDate)
                ' Add puts the stored time on top of whatever time temp_date already carries, so
                ' the result shows the stored time only when the converted date is at midnight.
                temp_date = temp_date.Add(status_modify_date.TimeOfDay)
                Return temp_date
            End If
        Catch ex As Exception
            Return Date.MinValue
        End Try

    End Function

End Class
