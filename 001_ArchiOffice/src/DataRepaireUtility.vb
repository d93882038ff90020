' Repairs an SQL Server database for the application with fixed SQL. It deletes child rows whose
' parent rows are gone, adds missing dashboard (home) rows and project bill defaults, and
' recomputes invoice, transaction and project money totals. The orphan cleanup is table-driven:
' Tables sets the order of work, SQLQueries holds one "table:DELETE ..." entry per table,
' lf_GetQuery pairs a table name with its statement, and gf_RemoveOrphanedRecords runs them in
' turn. The other methods build their own SQL, some on a new SqlConnection and some on the session
' connection "cnGlobal". Each Boolean method traps every exception and returns False, and
' statements run one after another with no transaction of the method's own, so a failure part-way
' can leave earlier changes in place.
Imports System.Data.SqlClient
Imports System.Web
''' <summary>
''' Every member is Shared, so the only state is the two cached lists and the two public SQL strings
''' they are built from.
''' </summary>
Public Class DataRepaireUtility

#Region "Constants"

    ''' <summary>
    ''' Cache for Tables, built on the first read of that property and reused afterwards.
    ''' </summary>
    Private Shared _tables As List(Of String)
    ''' <summary>
    ''' Cache for SQLQueries, built on the first read of that property and reused afterwards.
    ''' </summary>
    Private Shared _SQLQery As List(Of String)

    ''' <summary>
    ''' Table names in the order gf_RemoveOrphanedRecords processes them. Once the list is cached, a
    ''' later assignment to gs_Tables has no effect on it.
    ''' </summary>
    Public Shared ReadOnly Property Tables As List(Of String)
        Get
            If (_tables Is Nothing) Then
                ' The string is split on commas only, and the Select passes each piece through
                ' unchanged, so whitespace stays in the names. For example, the entry after
                ' "document_contact" starts with a tab. Callers must Trim before using a name.
                _tables = gs_Tables.Split(",").Select(Function(t) t).ToList()
            End If
            ' The same List instance is returned on every call, so a caller that changes it
            ' changes the order for every later caller.
            Return _tables
        End Get
    End Property

    ''' <summary>
    ''' One entry per table in the form "table:DELETE ...". Each entry after the first starts with a
    ''' space, and lf_GetQuery trims that space from the key.
    ''' </summary>
    Public Shared ReadOnly Property SQLQueries As List(Of String)
        Get
            If (_SQLQery Is Nothing) Then
                ' Splitting on "|" means no statement may contain a pipe character, or it would be
                ' cut into two entries.
                _SQLQery = gs_Query.Split("|").Select(Function(t) t).ToList()
            End If
            ' Cached like Tables: later changes to gs_Query are not picked up once this list
            ' exists.
            Return _SQLQery
        End Get
    End Property

    ''' <summary>
    ''' The order of these names is the order of the deletes. A parent listed before its child lets
    ''' the child's delete catch rows orphaned earlier in the same pass, as with invoice before
    ''' invoice_lineitems or home before home_elements. Because transaction_items comes before
    ''' transaction_table, items left behind by the transaction_table delete are only removed on a
    ''' later run. A name with no matching key in gs_Query is skipped.
    ''' </summary>
    Public Shared gs_Tables As String = "address,communications,contact_checkbox,document,document_contact," +
                                            vbTab + "document_project,drawing_contact,drawing_document,drawing_project,email_attachment," +
                                            "event_attendee,event_document,home,home_elements,invoice,invoice_lineitems,note_contact," +
                                                "note_document,note_project,pref_document_template,pref_job_code,pref_phase,pref_phases_job_codes," +
                                                "pref_project_team_member,pref_task,pref_task_type,pref_task_user,preferences_user," +
                                                "project_address,project_award,project_bill,project_contact,project_custom_field," +
                                                "project_function_codes,project_job_code,project_member,project_misc,project_phase," +
                                                "project_phase_job_code,project_profile_code,project_publication,project_task,project_task_contact," +
                                                "project_task_type,project_task_user,rfi_contact,rfi_project,security_group_privilege," +
                                                "security_group_report,submittal_contact,submittal_project,submittal_status_history,transaction_items," +
                                                "transaction_table,user_chart_categories,user_contact,user_home_master_items,user_hr,user_security_privilege," +
                                                "user_security_report,user_stats"


    'Query for No Parent relation table
    Public Shared gs_Query As String = "address:DELETE FROM [address] WHERE  ( contact_id IS NULL  OR contact_id NOT IN(" +
                                            " SELECT contact_id FROM [contact]) )|" +
                                        " communications:DELETE FROM [communications] WHERE  ( address_id IS NULL  OR address_id NOT IN(" +
                                            " SELECT address_id FROM [address]) ) AND ( contact_id IS NULL  OR contact_id NOT IN(" +
                                            " SELECT contact_id FROM [contact]) )|" +
                                        " contact_checkbox:DELETE FROM [contact_checkbox] WHERE  ( contact_id IS NULL  OR contact_id NOT IN(" +
                                            " SELECT contact_id FROM [contact]) )|" +
                                        " document:DELETE FROM [document] WHERE  ( parent_id IS NOT NULL  AND " +
                                            "parent_id NOT IN( SELECT document_id FROM [document]) )|" +
                                        " document_contact:DELETE FROM [document_contact] WHERE  ( document_id IS NULL  OR document_id NOT IN(" +
                                            " SELECT document_id FROM [document]) ) AND ( contact_id IS NULL  OR contact_id NOT IN(" +
                                            " SELECT contact_id FROM [contact]) )|" +
                                        " document_project:DELETE FROM [document_project] WHERE  ( document_id IS NULL  OR document_id NOT IN(" +
                                            " SELECT document_id FROM [document]) ) AND ( project_id IS NULL  OR project_id NOT IN(" +
                                            " SELECT project_id FROM [project]) )|" +
                                        " drawing_contact:DELETE FROM [drawing_contact] WHERE  ( drawing_id IS NULL  OR drawing_id NOT IN(" +
                                            " SELECT drawing_id FROM [drawing]) ) AND ( contact_id IS NULL  OR contact_id NOT IN(" +
                                            " SELECT contact_id FROM [contact]) )|" +
                                        " drawing_document:DELETE FROM [drawing_document] WHERE  ( drawing_id IS NULL  OR drawing_id NOT IN(" +
                                            " SELECT drawing_id FROM [drawing]) ) AND (document_id Is NULL  OR document_id NOT IN(" +
                                            " SELECT document_id FROM [document]) )|" +
                                        " drawing_project:DELETE FROM [drawing_project] WHERE  ( drawing_id IS NULL  OR drawing_id NOT IN(" +
                                            " SELECT drawing_id FROM [drawing]) ) AND (project_id Is NULL  OR project_id NOT IN(" +
                                            " SELECT project_id FROM [project]) )|" +
                                        " email_attachment:DELETE FROM [email_attachment] WHERE  ( email_id IS NULL  OR email_id NOT IN(" +
                                            " SELECT email_id FROM [email]) )|" +
                                        " event_attendee:DELETE FROM [event_attendee] WHERE  ( event_id IS NULL  OR event_id NOT IN(" +
                                            " SELECT event_id FROM [event]) )|" +
                                        " event_document:DELETE FROM [event_document] WHERE  ( event_id IS NULL  OR event_id NOT IN(" +
                                            " SELECT event_id FROM [event]) ) AND ( document_id IS NULL  OR document_id NOT IN(" +
                                            " SELECT document_id FROM [document]) )|" +
                                        " home:DELETE FROM [home] WHERE  ( user_id IS NULL  OR user_id NOT IN(" +
                                            " SELECT user_id FROM [user_table]) ) AND ( home_master_id IS NULL  OR home_master_id NOT IN(" +
                                            " SELECT home_master_id FROM [home_master]) )|" +
                                        " home_elements:DELETE FROM [home_elements] WHERE  ( home_id IS NULL  OR home_id NOT IN(" +
                                            " SELECT home_id FROM [home]) )|" +
                                        " invoice:DELETE FROM [invoice] WHERE  ( project_id IS NULL  OR project_id NOT IN(" +
                                            " SELECT project_id FROM [project]) )|" +
                                        " invoice_lineitems:DELETE FROM [invoice_lineitems] WHERE  ( project_id IS NULL  OR project_id NOT IN(" +
                                            " SELECT project_id FROM [project]) ) AND (invoice_id IS NULL  OR invoice_id NOT IN(" +
                                            " SELECT invoice_id FROM [invoice]) )|" +
                                        " note_contact:DELETE FROM [note_contact] WHERE  ( note_id IS NULL  OR note_id NOT IN(" +
                                            " SELECT note_id FROM [note]) )|" +
                                        " note_document:DELETE FROM [note_document] WHERE  ( note_id IS NULL  OR note_id NOT IN(" +
                                            " SELECT note_id FROM [note]) ) AND (document_id IS NULL  OR document_id NOT IN(" +
                                            " SELECT document_id FROM [document]) )|" +
                                        " note_project:DELETE FROM [note_project] WHERE  ( note_id IS NULL  OR note_id NOT IN(" +
                                            " SELECT note_id FROM [note]) ) AND (project_id IS NULL  OR project_id NOT IN(" +
                                            " SELECT project_id FROM [project]) )|" +
                                        " pref_document_template:DELETE FROM [pref_document_template] WHERE  (parent_id IS NOT  NULL  AND parent_id <> '00000000-0000-0000-0000-000000000000' AND parent_id NOT IN(" +
                                            " SELECT pref_document_template_id FROM [pref_document_template]) )|" +
                                        " pref_job_code:DELETE FROM [pref_job_codes] WHERE  ( parent_id IS NOT  NULL  AND parent_id <> '00000000-0000-0000-0000-000000000000' AND parent_id NOT IN(" +
                                            " SELECT pref_job_code_id FROM [pref_job_codes]) )|" +
                                        " pref_phase:DELETE FROM [pref_phases] WHERE  ( parent_id IS NOT  NULL  AND parent_id <> '00000000-0000-0000-0000-000000000000' AND parent_id NOT IN(" +
                                            " SELECT pref_phase_id FROM [pref_phases]) )|" +
                                        " pref_phases_job_codes:DELETE FROM [pref_phases_job_codes] WHERE  ( pref_phase_id IS NULL  OR pref_phase_id NOT IN(" +
                                            " SELECT pref_phase_id FROM [pref_phases]) ) AND (pref_job_code_id IS NULL  OR pref_job_code_id NOT IN(" +
                                            " SELECT pref_job_code_id FROM [pref_job_codes]) )|" +
                                        " pref_project_team_member:DELETE FROM [pref_project_team_member] WHERE  ( pref_project_team_id  IS NULL  OR pref_project_team_id NOT IN(" +
                                            " SELECT pref_project_team_id FROM [pref_project_team]) ) AND (user_id IS NULL  OR user_id NOT IN(" +
                                            " SELECT user_id FROM [user_table]) )|" +
                                        " pref_task:DELETE FROM [pref_task] WHERE  ( parent_id IS NOT  NULL  AND parent_id <> '00000000-0000-0000-0000-000000000000' AND parent_id NOT IN(" +
                                            " SELECT pref_task_id FROM [pref_task]) )|" +
                                        " pref_task_type:DELETE FROM [pref_task_type] WHERE  ( pref_phase_id IS NULL  OR pref_phase_id NOT IN(" +
                                            " SELECT pref_phase_id FROM [pref_phases]) )|" +
                                        " pref_task_user:DELETE FROM [pref_task_user] WHERE  ( pref_task_id IS NULL  OR pref_task_id NOT IN(" +
                                            " SELECT pref_task_id FROM [pref_task]) ) AND (user_id IS NULL  OR user_id NOT IN(" +
                                            " SELECT user_id FROM [user_table]) )|" +
                                        " preferences_user:DELETE FROM [preferences_user] WHERE  ( user_id IS NULL  OR user_id NOT IN(" +
                                            " SELECT user_id FROM [user_table]) )|" +
                                        " project_address:DELETE FROM [project_address] WHERE  ( project_id IS NULL  OR project_id NOT IN(" +
                                            " SELECT project_id FROM [project]) )|" +
                                        " project_award:DELETE FROM [project_award] WHERE  ( project_id IS NULL  OR project_id NOT IN(" +
                                            " SELECT project_id FROM [project]) )|" +
                                        " project_bill:DELETE FROM [project_bill] WHERE  ( project_id IS NULL  OR project_id NOT IN(" +
                                            " SELECT project_id FROM [project]) )|" +
                                        " project_contact:DELETE FROM [project_contact] WHERE  ( project_id IS NULL  OR project_id NOT IN(" +
                                            " SELECT project_id FROM [project]) )|" +
                                        " project_custom_field:DELETE FROM [project_custom_field] WHERE  ( pref_project_custom_field_id IS NULL  OR pref_project_custom_field_id NOT IN(" +
                                            " SELECT pref_project_custom_field_id FROM [pref_project_custom_field]) )|" +
                                        " project_function_codes:DELETE FROM [project_function_codes] WHERE  ( project_id IS NULL  OR project_id NOT IN(" +
                                            " SELECT project_id FROM [project]) ) AND (Project_function_code_id IS NULL  OR Project_function_code_id NOT IN(" +
                                            " SELECT Project_function_code_id FROM [project_function_codes]) )|" +
                                        " project_job_code:DELETE FROM [project_job_code] WHERE  ( project_id IS NULL  OR project_id NOT IN(" +
                                            " SELECT project_id FROM [project]) ) AND (parent_id IS NOT NULL  AND parent_id <> '00000000-0000-0000-0000-000000000000' AND parent_id NOT IN(" +
                                            " SELECT project_job_code_id FROM [project_job_code]) )|" +
                                        " project_member:DELETE FROM [project_member] WHERE  ( user_id IS NULL  OR user_id NOT IN(" +
                                            " SELECT user_id FROM [user_table]) ) AND ( project_id IS NULL  OR project_id NOT IN(" +
                                            " SELECT project_id FROM [project]) )|" +
                                        " project_misc:DELETE FROM [project_misc] WHERE  ( project_id IS NULL  OR project_id NOT IN(" +
                                            " SELECT project_id FROM [project]) )|" +
                                        " project_phase:DELETE FROM [project_phase] WHERE  ( project_id IS NULL  OR project_id NOT IN(" +
                                            " SELECT project_id FROM [project]) ) AND ( parent_id IS NOT NULL  AND parent_id <> '00000000-0000-0000-0000-000000000000' AND parent_id NOT IN(" +
                                            " SELECT project_phase_id FROM [project_phase]) )|" +
                                        " project_phase_job_code:DELETE FROM [project_phase_job_code] WHERE  ( project_phase_id IS NULL  OR project_phase_id NOT IN(" +
                                            " SELECT project_phase_id FROM [project_phase]) ) AND ( project_job_code_id  IS NULL  OR project_job_code_id NOT IN(" +
                                            " SELECT project_job_code_id FROM [project_job_code]) )|" +
                                        " project_profile_code:DELETE FROM [project_profile_code] WHERE  ( project_id IS NULL  OR project_id NOT IN(" +
                                            " SELECT project_id FROM [project]) ) AND (project_profile_code_id IS NULL  OR project_profile_code_id NOT IN(" +
                                            " SELECT project_profile_code_id FROM [project_profile_code]) )|" +
                                        " project_publication:DELETE FROM [project_publication] WHERE  ( project_id  IS NULL  OR project_id NOT IN(" +
                                            " SELECT project_id FROM [project]) )|" +
                                        " project_task:DELETE FROM [project_task] WHERE  ( phase_id  IS NULL  OR phase_id NOT IN(" +
                                            " SELECT phase_id FROM [project_phase]) ) AND (project_id  IS NULL  OR project_id NOT IN(" +
                                            " SELECT project_id FROM [project]) ) AND ( parent_id IS NOT NULL  AND parent_id <> '00000000-0000-0000-0000-000000000000' AND parent_id NOT IN(" +
                                            " SELECT project_task_id FROM [project_task]) )|" +
                                        " project_task_contact:DELETE FROM [project_task_contact] WHERE  ( task_id  IS NULL  OR task_id NOT IN(" +
                                            " SELECT task_id FROM [project_task]) ) AND ( contact_id  IS NULL  OR contact_id NOT IN(" +
                                            " SELECT contact_id FROM [contact]) )|" +
                                        " project_task_type:DELETE FROM [project_task_type] WHERE  ( project_phase_id  IS NULL  OR project_phase_id NOT IN(" +
                                            " SELECT project_phase_id FROM [project_phase]) )|" +
                                        " project_task_user:DELETE FROM [project_task_user] WHERE  ( user_id  IS NULL  OR user_id NOT IN(" +
                                            " SELECT user_id FROM [user_table]) ) AND (task_id  IS NULL  OR task_id NOT IN(" +
                                            " SELECT task_id FROM [project_task]) )|" +
                                        " rfi_contact:DELETE FROM [rfi_contact] WHERE  ( rfi_id  IS NULL  OR rfi_id NOT IN(" +
                                            " SELECT rfi_id FROM [rfi]) ) AND (contact_id  IS NULL  OR contact_id NOT IN(" +
                                            " SELECT contact_id FROM [contact]) )|" +
                                        " rfi_project:DELETE FROM [rfi_project] WHERE  ( rfi_id  IS NULL  OR rfi_id NOT IN(" +
                                            " SELECT rfi_id FROM [rfi]) ) AND ( project_id  IS NULL  OR project_id NOT IN(" +
                                            " SELECT project_id FROM [project]) )|" +
                                        " security_group_privilege:DELETE FROM [security_group_privilege] WHERE  ( security_group_id  IS NULL  OR security_group_id NOT IN(" +
                                            " SELECT security_group_id FROM [security_group]) ) AND ( security_privilege_id  IS NULL  OR security_privilege_id NOT IN(" +
                                            " SELECT security_privilege_id FROM [security_privilege]) )|" +
                                        " security_group_report:DELETE FROM [security_group_report] WHERE  ( report_id  IS NULL  OR report_id NOT IN(" +
                                            " SELECT report_id FROM [report]) ) AND ( security_group_id  IS NULL  OR security_group_id NOT IN(" +
                                            " SELECT security_group_id FROM [security_group]) )|" +
                                        " submittal_contact:DELETE FROM [submittal_contact] WHERE  ( submittal_id  IS NULL  OR submittal_id NOT IN(" +
                                            " SELECT submittal_id FROM [submittal]) ) AND (contact_id  IS NULL  OR contact_id NOT IN(" +
                                            " SELECT contact_id FROM [contact]) )|" +
                                        " submittal_project:DELETE FROM [submittal_project] WHERE  ( submittal_id  IS NULL  OR submittal_id NOT IN(" +
                                            " SELECT submittal_id FROM [submittal]) ) AND ( project_id  IS NULL  OR project_id NOT IN(" +
                                            " SELECT project_id FROM [project]) )|" +
                                        " submittal_status_history:DELETE FROM [submittal_status_history] WHERE  (  submittal_id  IS NULL  OR submittal_id NOT IN(" +
                                            " SELECT submittal_id FROM [submittal]) )|" +
                                        " transaction_items:DELETE FROM [transaction_items] WHERE  ( trans_id  IS NULL  OR trans_id NOT IN(" +
                                            " SELECT trans_id FROM [transaction_table]) )|" +
                                        " transaction_table:DELETE FROM [transaction_table] WHERE  ( project_id  IS NULL  OR project_id NOT IN(" +
                                            " SELECT project_id FROM [project]) )|" +
                                        " user_chart_categories:DELETE FROM [user_chart_categories] WHERE  ( user_id  IS NULL  OR user_id NOT IN(" +
                                            " SELECT user_id FROM [user_table]) )|" +
                                        " user_contact:DELETE FROM [user_contact] WHERE  ( user_id  IS NULL  OR user_id NOT IN(" +
                                            " SELECT user_id FROM [user_table]) )|" +
                                        " user_home_master_items:DELETE FROM [user_home_master_items] WHERE  ( user_id  IS NULL  OR user_id NOT IN(" +
                                            " SELECT user_id FROM [user_table]) )|" +
                                        " user_hr:DELETE FROM [user_hr] WHERE  ( user_id  IS NULL  OR user_id NOT IN(" +
                                            " SELECT user_id FROM [user_table]) )|" +
                                        " user_security_privilege:DELETE FROM [user_security_privilege] WHERE  ( user_id  IS NULL  OR user_id NOT IN(" +
                                            " SELECT user_id FROM [user_table]) )|" +
                                        " user_security_report:DELETE FROM [user_security_report] WHERE  ( user_id  IS NULL  OR user_id NOT IN(" +
                                            " SELECT user_id FROM [user_table]) )|" +
                                        " user_stats:DELETE FROM [user_stats] WHERE  ( user_id  IS NULL  OR user_id NOT IN(" +
                                            " SELECT user_id FROM [user_table]) )"

#End Region

#Region "Common Function"

    ''' <summary>
    ''' Runs the delete for each name in Tables, in list order, on one new connection. Each DELETE
    ''' in gs_Query removes a row only when every parent reference it tests is null or missing,
    ''' because the conditions are joined with AND. For example, a communications row goes only when
    ''' both its address and its contact are gone. A self-referencing delete such as the one for
    ''' document cannot see children of rows it removes in the same statement, so deep chains need
    ''' repeated runs. Returns True only if every statement ran without an exception.
    ''' </summary>
    Public Shared Function gf_RemoveOrphanedRecords(pDelDocs As Boolean) As Boolean
        Dim ls_log As String = ""
        Try
            ' The connection is disposed on leaving the Using block, including when an exception
            ' is thrown.
            Using cn As New SqlConnection(New SQLNative().ConnectionString)
                ' A newly constructed SqlConnection starts Closed, so this opens it.
                If cn.State = ConnectionState.Closed Then
                    cn.Open()
                End If
                Dim cmd As SqlCommand = cn.CreateCommand
                ' Without a transaction each DELETE commits on its own. If a later table fails,
                ' the deletes already done stay committed and the method returns False.
                cmd.Transaction = Nothing
                ls_log = DateTime.Now.ToString + vbCr
                ls_log = ls_log + "RemoveOrphanedRecords started" + vbCr

                ' Each name is trimmed here because Tables keeps the whitespace from gs_Tables,
                ' and lf_GetQuery compares keys with the name as given.
                For Each query As String In Tables
                    cmd.CommandText = lf_GetQuery(query.Trim)
                    ' An empty string means lf_GetQuery found no entry for this table or could not
                    ' read it, so nothing runs for that table.
                    If (String.IsNullOrEmpty(cmd.CommandText)) Then
                        Continue For
                    Else
                        ' ExecuteNonQuery runs inside the string expression, and the rows it
                        ' deleted are written into the log text, for example "[address] (3 row(s)
                        ' affected)".
                        ls_log = ls_log & vbCr & "[" & query.Trim & "] (" & cmd.ExecuteNonQuery & " row(s) affected)"
                    End If
                Next

            End Using
            ' Reached only after the whole loop has run without an exception.
            Return True
        Catch ex As Exception
            ls_log = ls_log + vbCr + "Exception:" + ex.ToString + vbCr
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the SQL part of the SQLQueries entry whose key matches table, ignoring case. Returns
    ''' String.Empty when there is no match or on any error. The key is trimmed but table is not, so
    ''' callers pass a trimmed name.
    ''' </summary>
    Public Shared Function lf_GetQuery(table As String) As String
        Try
            ' First throws InvalidOperationException when no entry matches. The Catch turns that
            ' into String.Empty, which the caller treats as "skip this table".
            Dim query = SQLQueries.First(Function(s)
                                             ' Worked case: for table "address", the entry "
                                             ' address:DELETE FROM [address] ..." splits to "
                                             ' address", which trims and upper-cases to "ADDRESS"
                                             ' and matches.
                                             Return s.Split(":")(0).Trim.ToUpper = table.ToUpper()
                                         End Function)
            ' An entry returned by First is never empty here, since an empty entry's key could not
            ' equal a table name.
            If (Not String.IsNullOrEmpty(query)) Then
                ' Only the text between the first and second colon is returned, so a statement
                ' must contain no ":" or it would be cut short.
                Return query.Split(":")(1)
            End If

            Return String.Empty
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Finds every project with no project_bill row and calls
    ''' ProjectAddNewProject.Add_Project_InvoiceDefaults for each one, passing the project id, its
    ''' type id and the session's gs_ol_client value. It must run inside a web request with session
    ''' state, because it reads HttpContext.Current.Session.
    ''' </summary>
    Public Shared Function gf_CheckProjectBill() As Boolean
        Try
            ' NOT IN selects projects that have no bill rows at all. A project with even one
            ' project_bill row is left out.
            Dim ls_sql As String = "SELECT project_id,project_type_id FROM project WHERE project_id NOT IN(SELECT project_id FROM project_bill)"
            Dim ldt_ProjectIds As DataTable = TypeHelper.gf_GetDataTable(ls_sql)
            ' Projects are handled one at a time. If one fails, the loop stops, projects already
            ' processed keep their defaults, and the method returns False.
            For Each item In ldt_ProjectIds.Rows
                ' DataRow lookup by column name ignores case, so "Project_id" reads the selected
                ' project_id column. Guid.Parse throws on a value that is not a GUID, which ends
                ' the loop through the Catch.
                ProjectAddNewProject.Add_Project_InvoiceDefaults(Guid.Parse(item("Project_id").ToString()), item("project_type_id").ToString(), System.Web.HttpContext.Current.Session("gs_ol_client"))
            Next

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    'Co-incident has odd reports and home elements and missing data in home table , script will Repaire that one
    Public Shared Function gf_RepaireDashboardSetting() As Boolean
        ' Makes sure every user has one home row per home_master row, inserting any that are
        ' missing. The check runs as a nested loop, so the number of count queries is users ×
        ' masters; for example, 10 users and 20 masters make 200 round trips. Existing home rows
        ' are never changed.
        Try
            ' Both lists are read once, before the connection below is opened, so users or masters
            ' added during the run are not covered.
            Dim ls_sql As String = "SELECT User_id FROM User_table"
            Dim ldt_users As DataTable = TypeHelper.gf_GetDataTable(ls_sql)
            ls_sql = "SELECT * FROM home_master"
            Dim ldt_homemaster As DataTable = TypeHelper.gf_GetDataTable(ls_sql)
            Using cn As New SqlConnection(New SQLNative().ConnectionString)
                cn.Open()
                Dim cmd As SqlCommand = cn.CreateCommand
                cmd.Transaction = Nothing
                Dim Exist As Integer = 0
                Dim li_Actives As New List(Of String)({"NEWS", "TIMEEXPENSE", "APPOINTMENTS", "TODO", "INVOICING", "PROFITABILITY"})
                For Each user In ldt_users.Rows
                    For Each master In ldt_homemaster.Rows
                        ' count(*) never returns NULL, so the result is 0 whenever the pair has no
                        ' home row.
                        cmd.CommandText = "select isnull(count(*),0) from home where user_id=@user_id AND home_master_id=@home_master_id"
                        ' Parameters are cleared for each pair because the insert below adds three
                        ' more parameters to the same command.
                        cmd.Parameters.Clear()
                        cmd.Parameters.AddWithValue("@user_id", user("User_id").ToString)
                        cmd.Parameters.AddWithValue("@home_master_id", master("home_master_id").ToString)
                        ' ExecuteScalar returns an Object, which is converted to Integer here.
                        Exist = cmd.ExecuteScalar()
                        If (Exist = 0) Then
                            ' The insert reuses @user_id and @home_master_id, which are still on
                            ' the command from the count query, and adds the other three
                            ' parameters. home_id is generated in SQL by newid().
                            cmd.CommandText = "INSERT INTO home(home_id,home_name,home_master_id,user_id,flag_system,ol_client_id)VALUES(newid(),@home_name,@home_master_id,@user_id,@flag_system,@ol_client_id)"
                            cmd.Parameters.AddWithValue("@home_name", master("form_name").ToString)
                            cmd.Parameters.AddWithValue("@flag_system", If(li_Actives.Contains(master("form_name").ToString().ToUpper()), 1, 0))
                            ' Reads the client id from the current session, so this also needs a
                            ' live request with session state.
                            cmd.Parameters.AddWithValue("@ol_client_id", HttpContext.Current.Session("gs_ol_client"))
                            Exist = cmd.ExecuteNonQuery()
                        End If
                    Next
                Next
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds the paid amount, remaining amount, fully-paid flag and outstanding total of
    ''' invoices from their transaction_items. The steps run in a fixed order on one connection,
    ''' each committing on its own.
    ''' </summary>
    Public Shared Function gf_ResetInvoiceFullyPaid() As Boolean
        Dim ls_log As String = ""
        Try
            Using cn As New SqlConnection(New SQLNative().ConnectionString)
                cn.Open()
                Dim cmd As SqlCommand = cn.CreateCommand
                cmd.Transaction = Nothing
                ' Clears the fully-paid flag on invoices whose summed items, rounded to 2 places,
                ' differ from invoice_amount. Invoices whose items add up exactly, and invoices
                ' with no items at all (the inner join drops them), are not touched.
                cmd.CommandText = "UPDATE invoice SET flag_fully_paid = NULL FROM invoice" +
                                    " INNER JOIN (SELECT invoice_id, SUM(amount) AS amount" +
                                    " FROM transaction_items GROUP BY invoice_id) t ON invoice.invoice_id = t.invoice_id" +
                                    " WHERE ROUND(invoice_amount,2) <> ROUND(t.amount,2); "
                cmd.ExecuteNonQuery()

                ' For the same set of invoices, stores the summed items as invoice_paid and the
                ' difference as invoice_remaining. For example, invoice_amount 100 with items 40
                ' and 30 gives paid 70 and remaining 30.
                cmd.CommandText = "UPDATE invoice SET invoice_paid = t.amount, invoice_remaining = invoice_amount - t.amount " +
                                    " FROM invoice INNER JOIN (SELECT invoice_id, SUM(amount) AS amount" +
                                    " FROM transaction_items GROUP BY invoice_id) t ON invoice.invoice_id = t.invoice_id" +
                                    " WHERE ROUND(invoice_amount,2) <> ROUND(t.amount,2);"
                cmd.ExecuteNonQuery()

                ' Invoices with no transaction_items at all (the LEFT JOIN finds no match) are
                ' reset to unpaid: paid 0, remaining equal to the full amount, flag cleared.
                cmd.CommandText = "UPDATE invoice SET flag_fully_paid = NULL, invoice_paid = 0, invoice_remaining = invoice_amount" +
                                    " WHERE invoice_id in (SELECT i.invoice_id" +
                                    " FROM invoice i LEFT JOIN  transaction_items t on i.invoice_id = t.invoice_id" +
                                    " WHERE t.invoice_id IS NULL)"
                cmd.ExecuteNonQuery()

                ' Runs after the reset above, so a zero-amount invoice with no items, whose flag
                ' the reset just cleared, ends up marked fully paid.
                cmd.CommandText = "UPDATE invoice SET flag_fully_paid = 1 where invoice_amount = 0"
                cmd.ExecuteNonQuery()
                ' Any invoice flagged fully paid, including the zero-amount ones just flagged, has
                ' its outstanding total set to 0.
                cmd.CommandText = "UPDATE invoice SET clc_outstanding = 0 where flag_fully_paid = 1"
                cmd.ExecuteNonQuery()
                ' Runs the reset, the zero-amount flag and the outstanding clear again in the same
                ' order, which gives the same end state as the first pass.
                cmd.CommandText = "UPDATE invoice SET flag_fully_paid = NULL, invoice_paid = 0, invoice_remaining = invoice_amount" +
                                    " WHERE invoice_id in (SELECT i.invoice_id" +
                                    " FROM invoice i LEFT JOIN  transaction_items t on i.invoice_id = t.invoice_id" +
                                    " WHERE t.invoice_id IS NULL)"
                cmd.ExecuteNonQuery()

                cmd.CommandText = "UPDATE invoice SET flag_fully_paid = 1 where invoice_amount = 0"
                cmd.ExecuteNonQuery()
                cmd.CommandText = "UPDATE invoice SET clc_outstanding = 0 where flag_fully_paid = 1"
                cmd.ExecuteNonQuery()
            End Using
            Return True
        Catch ex As Exception

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Recomputes project money summaries, normalises null amounts, re-derives invoice payment
    ''' fields for projects whose stored balance is out of line, and removes transactions that have
    ''' no items. Every statement goes through gf_ExecuteQuery or gf_GetDataTable2 on the session's
    ''' "cnGlobal" connection, so it needs a live request with session state. The derived columns
    ''' are computed after their inputs, so the order of the statements matters.
    ''' </summary>
    Public Shared Function gf_ReCalculateAccSumms() As Boolean
        Try
            Dim ldt_project As DataTable = New DataTable
            ' Retainer balance per project = items paid into a retainer minus items paid out of
            ' one, counting only transactions flagged as retainer. For example, 500 in and 200 out
            ' gives 300. Projects with no retainer transactions are not updated, because of the
            ' inner join.
            Dim ls_sql As String = "UPDATE project SET clc_project_retainer_balance = T.Retainer_Balance FROM (SELECT TI.project_id, SUM(CASE WHEN flag_payment_to_retainer = 1" +
                                   " THEN TI.amount ELSE 0 END - CASE WHEN flag_payment_from_retainer =  1 THEN TI.amount ELSE 0 END) AS Retainer_Balance FROM transaction_items TI" +
                                   " INNER JOIN transaction_table TT ON TI.trans_id = TT.trans_id WHERE TT.flag_retainer = 1 GROUP BY TI.project_id)T INNER JOIN project ON T.project_id = Project.project_id"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)

            ' Cost = cost_rate × hours for time slips (slip_type_id 1), plus the same for
            ' reimbursable expense slips (slip_type_id 2). For example, 4 h at 50 plus a
            ' reimbursable 1 × 10 gives 210. Because this is a correlated subquery, a project with
            ' no time_expense rows gets NULL.
            ls_sql = "UPDATE project SET clc_t_cost = (SELECT SUM(CASE WHEN t.slip_type_id = 1 THEN t.cost_rate * t.hours ELSE 0 END + CASE WHEN t.slip_type_id = 2 AND t.flag_reimbursable = 1 THEN t.cost_rate * t.hours ELSE 0 END) FROM time_expense t WHERE t.project_id = project.project_id GROUP BY project_id)"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)


            ' Sets both the invoiced total and the net total to the sum of finalized invoice
            ' amounts, counting only invoices whose ol_client_id is 1.
            ls_sql = "UPDATE project SET clc_t_invoiced =inv.RAmount,clc_t_net=inv.NAmount FROM (select i.project_id,SUM(I.invoice_amount)as RAmount, SUM(I.invoice_amount) as NAmount" +
                                 " FROM invoice I where I.ol_client_id = " & 1 &
                                 " AND I.flag_finalized = 1 " +
                                 " GROUP BY project_id) " +
                                 " Inv" + vbTab + "INNER JOIN project P ON inv.project_id = P.project_id"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)


            ' Paid total: payments, overpayments and credits count as positive, refunds as
            ' negative, and retainer items count only when drawn from a retainer and not a
            ' retainer refund. Every other type maps to NULL, which SUM skips. For example, a
            ' payment of 100 and a refund of 20 give 80. Only items with ol_client_id 1 are
            ' counted.
            ls_sql = "UPDATE project SET clc_t_paid = TT.payment" +
                                " FROM (SELECT T.project_id, SUM(ROUND(CASE WHEN T.trans_type = 'Payment' THEN T.amount WHEN T.trans_type = 'Overpayment' THEN T.amount WHEN T.trans_type = 'Credit' THEN T.amount WHEN T.trans_type = 'Refund' THEN T.amount * -1 WHEN T.trans_type = 'Retainer' AND T1.flag_payment_from_retainer = 1  AND (t.flag_retainer_refund IS NULL OR t.flag_retainer_refund = 0) THEN T.amount ELSE NULL End,2)) AS Payment" +
                                " FROM [transaction_items] T LEFT JOIN [transaction_table] t1 ON t.trans_id = t1.trans_id" +
                                " WHERE T.ol_client_id = " & 1 &
                                " GROUP BY T.project_id) TT" +
                                " INNER JOIN project ON project.project_id = TT.project_id"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)


            ' Must run after the cost and net updates above, since it reads them. If any operand
            ' is NULL, as with a project that has no time entries, the result is NULL.
            ls_sql = "UPDATE project SET clc_t_profit_accrued = clc_t_net - clc_t_cost - clc_t_credit"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)

            ' Reads the paid and cost values set above; a NULL in either leaves this profit NULL.
            ls_sql = "UPDATE project SET  clc_t_profit_cash = clc_t_paid - clc_t_cost"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)

            ' Project balance = invoiced − paid, again depending on both earlier updates. For
            ' example, invoiced 1000 and paid 900 give 100.
            ls_sql = "UPDATE project SET clc_t_project_balance = clc_t_invoiced - clc_t_paid"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)

            ' Turns null item amounts into 0, so sums and comparisons made later treat them as
            ' zero.
            ls_sql = "UPDATE transaction_items SET amount = COALESCE(amount, 0), amount_refund  = COALESCE(amount_refund, 0), amount_refund_retainer = COALESCE(amount_refund_retainer, 0) "
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)

            ' Does the same for the transaction header amounts and running balances.
            ls_sql = "UPDATE transaction_table SET amount = COALESCE(amount,0), clc_amount_remaining = COALESCE(clc_amount_remaining,0)," +
                                     " clc_account_balance = COALESCE(clc_account_balance,0), clc_retainer_balance = COALESCE(clc_retainer_balance,0)"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)

            ' Picks projects whose stored balance is greater than finalized invoices minus
            ' payments, using the same payment rules as the paid total but unrounded. For example,
            ' stored balance 150, invoiced 1000 and payments 900 give 150 − 100 = 50 > 0, so the
            ' project is chosen. The inner joins keep only projects that have both payments and
            ' finalized invoices.
            ls_sql = "SELECT p.project_id,p.project_name, p.clc_t_project_balance, tp.Payment, inv.RAmount" +
                               " FROM project p INNER JOIN (SELECT T.project_id, SUM(CASE WHEN T.trans_type = 'Payment' THEN T.amount WHEN T.trans_type = 'Overpayment' THEN T.amount WHEN T.trans_type = 'Credit' THEN T.amount WHEN T.trans_type = 'Refund' THEN T.amount * -1 WHEN T.trans_type = 'Retainer' AND T1.flag_payment_from_retainer = 1  AND (t.flag_retainer_refund IS NULL OR t.flag_retainer_refund = 0) THEN T.amount ELSE NULL END) AS Payment" +
                               " FROM [transaction_items] T" + vbTab + "LEFT JOIN [transaction_table] t1 ON t.trans_id = t1.trans_id" +
                               " WHERE  T.ol_client_id = " & 1 &
                               " GROUP BY T.project_id) as TP ON p.project_id = TP.project_id" +
                               " INNER Join (SELECT i.project_id,SUM(I.invoice_amount)as RAmount FROM invoice I where I.ol_client_id = " & 1 &
                               " AND I.flag_finalized = 1 group by project_id) Inv  ON inv.project_id = P.project_id" +
                               " WHERE(p.clc_t_project_balance - (inv.RAmount - tp.Payment) > 0)"
            ' The session value is cast to SqlConnection for this helper, while gf_ExecuteQuery
            ' receives it uncast.
            ldt_project = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), ls_sql)

            ' With no rows, or no table returned, the per-project repair is skipped and only the
            ' final cleanup runs.
            If (ldt_project IsNot Nothing AndAlso ldt_project.Rows.Count > 0) Then
                For Each row As DataRow In ldt_project.Rows

                    ' invoice_paid is recalculated from the invoice's own items, rounded to 2
                    ' places; an invoice with no items gets 0 through COALESCE.
                    ls_sql = "UPDATE i SET i.invoice_paid = (SELECT ROUND(COALESCE(SUM(ti.amount),0),2) FROM transaction_items ti WHERE ti.invoice_id = i.invoice_id) FROM invoice i WHERE i.project_id = '" + row("project_id").ToString + "'"
                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)

                    ' Uses the invoice_paid value just written, so it must follow the statement
                    ' above.
                    ls_sql = "UPDATE i SET i.invoice_remaining = ROUND(i.invoice_amount - i.invoice_paid,2) FROM invoice i WHERE i.project_id = '" + row("project_id").ToString + "'"
                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)

                    'Update Fully Paid flag
                    ls_sql = "UPDATE i SET i.flag_fully_paid = CASE WHEN ROUND(i.invoice_remaining,2) = 0 THEN 1 WHEN i.flag_fully_paid = 1 THEN 1 ELSE 0 END FROM invoice i WHERE i.project_id = '" + row("project_id").ToString + "'"
                    ' Remaining rounding to 0 sets the flag to 1. A flag already 1 stays 1, so
                    ' this step never un-flags a paid invoice. Anything else becomes 0.
                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)

                    ' Balance due copies the rounded remaining amount, so it depends on the
                    ' invoice_remaining update above.
                    ls_sql = "UPDATE i SET i.clc_balance_due = ROUND(i.invoice_remaining, 2) FROM invoice i WHERE i.project_id = '" + row("project_id").ToString + "'"
                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)

                    ls_sql = "UPDATE transaction_table SET clc_amount_remaining = 0, amount = COALESCE(SUM(ti.amount),0) from transaction_items ti INNER JOIN transaction_table t ON ti.trans_id = t.trans_id WHERE t.clc_amount_remaining <> 0 AND ti.project_id = '" + row("project_id").ToString + "'"
                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)
                Next
            End If

            ' Removes transaction headers that have no items at all, including any emptied by the
            ' earlier cleanup.
            ls_sql = "DELETE FROM transaction_table WHERE trans_id IN (SELECT t.trans_id FROM [transaction_table] t WHERE (SELECT COUNT(*) FROM transaction_items ti WHERE ti.trans_id = t.trans_id) = 0)"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function



    ''' <summary>
    ''' Fills in missing display names for phases and job codes, then marks time and expense slips
    ''' that lack required data with the "incomplete" images. It only ever sets the incomplete
    ''' images; slips already marked keep them, and no step here marks a slip complete.
    ''' </summary>
    Public Shared Function gf_RepairTimeEntries() As Boolean
        Dim ldt_dataTable As DataTable = New DataTable
        Try
            ' A null display name is filled from the job code's own name; display names already
            ' set are left alone.
            Dim ls_sql = "UPDATE project_job_code SET clc_display_jobcodename = job_code_name WHERE clc_display_jobcodename IS NULL"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)

            ' Same fill for phases: only rows whose display name is NULL are changed.
            ls_sql = "UPDATE project_phase SET clc_display_phasename = phase_name WHERE clc_display_phasename IS NULL"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)

            ' Time slips (slip_type_id 1) count as incomplete when any of user, project, phase or
            ' job code is null or equal to the literal GUID shown, when the date is missing, or
            ' when bill rate or hours is null or 0.
            ls_sql = "UPDATE time_expense SET completion_image = '../AO_Images/slip_incomplete.png', clc_completion_image = '../AO_Images/slip_incomplete_sm.png'" +
                     " WHERE slip_type_id = 1 AND (ISNULL(user_id,'00000000-0000-0000-0000-000000000000') = '00000000-0000-0000-0000-000000000000' OR ISNULL(project_id,'00000000-0000-0000-0000-000000000000') = '00000000-0000-0000-0000-000000000000' " +
                     " OR ISNULL(phase_id,'00000000-0000-0000-0000-000000000000') = '00000000-0000-0000-0000-000000000000' OR ISNULL(job_code_id,'00000000-0000-0000-0000-000000000000') = '00000000-0000-0000-0000-000000000000'" +
                     " OR slip_date IS NULL OR ISNULL(bill_rate,0) = 0 OR ISNULL(hours,0) = 0)"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)

            ' Expense slips (slip_type_id 2) use the same tests plus a required account code.
            ls_sql = "UPDATE time_expense SET completion_image = '../AO_Images/slip_incomplete.png', clc_completion_image = '../AO_Images/slip_incomplete_sm.png'" +
                     " WHERE slip_type_id = 2 AND (ISNULL(user_id,'00000000-0000-0000-0000-000000000000') = '00000000-0000-0000-0000-000000000000' OR ISNULL(project_id,'00000000-0000-0000-0000-000000000000') = '00000000-0000-0000-0000-000000000000' " +
                     " OR ISNULL(phase_id,'00000000-0000-0000-0000-000000000000') = '00000000-0000-0000-0000-000000000000' OR ISNULL(job_code_id,'00000000-0000-0000-0000-000000000000') = '00000000-0000-0000-0000-000000000000'" +
                     " OR slip_date IS NULL OR ISNULL(bill_rate,0) = 0 OR ISNULL(hours,0) = 0 OR ISNULL(account_code_id,'00000000-0000-0000-0000-000000000000') = '00000000-0000-0000-0000-000000000000')"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Points each invoice_options row whose invoice_report matches no existing template at the
    ''' template whose file_name is 'Invoice Type B'. If no template has that name, the subquery
    ''' yields NULL and the report is set to NULL. If several do, SQL Server raises an error and the
    ''' method returns False. Rows whose invoice_report is NULL do not satisfy NOT IN, so they are
    ''' left unchanged.
    ''' </summary>
    Public Shared Function gf_SetDefaultInvoiceTemplates() As Boolean
        Try
            Dim ldt_TS As DataTable = New DataTable
            Dim ls_Sql = "UPDATE invoice_options SET invoice_report = (SELECT pref_document_template_id FROM pref_document_template WHERE file_name = 'Invoice Type B')" +
                         " WHERE invoice_report NOT IN (SELECT pref_document_template_id FROM pref_document_template)"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_Sql)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class
