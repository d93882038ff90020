' Upgrades a client database in numbered steps, comparing the build number stored in
' ol_client.minor_version with fixed thresholds. ApplySchemaPatches reads the running assembly's
' file version into shared fields and reads the stored build. It then runs, in ascending order,
' each patch block whose threshold is above the stored build. After each block it records that
' threshold through fp_UpdateAppVersion, so later calls skip the finished blocks. The blocks at 31
' and 59 reload system report rows from a local OLE DB settings database through
' LoadMasterDBSettings, and the block at 31 also rebuilds report security rows. All statements go
' through the session's "cnGlobal" connection. The other helpers work on invoice line-item
' hierarchies, phase display names and indexes.
Imports System.Web

Public Class DeployDatabaseChanges
    ''' <summary>
    ''' Shared fields keep the executing assembly's file version between calls. Each
    ''' ApplySchemaPatches call rewrites them, and only li_newBuild is read afterwards, for the
    ''' early-exit comparison.
    ''' </summary>
    Shared ls_CurrentAppVersion As String = String.Empty
    Shared li_newMajor As Integer = 0
    Shared li_newMinor As Integer = 0
    Shared li_newBuild As Integer = 0
    Shared li_newRevision As Integer = 0

    Public Shared Function ApplySchemaPatches() As Boolean
        ls_CurrentAppVersion = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileVersion
        li_newMajor = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileMajorPart
        li_newMinor = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileMinorPart
        li_newBuild = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileBuildPart
        li_newRevision = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FilePrivatePart

        Dim bool_forceTests As Boolean = False
        Dim l_sql As String = String.Empty

        Try

            ' The stored build is taken from ol_client without a WHERE clause, so the scalar comes
            ' from the first row returned. Each block below compares against this single value,
            ' which is read only once, before any block updates it.
            Dim li_currBuild As Integer = gf_ExecuteQueryScalar("SELECT minor_version FROM ol_client;", HttpContext.Current.Session("cnGlobal"), "Integer")

            'NOTE:  THERE CAN NO LONGER BE ANY COMMENES LEFT IN MIDDLE OF SQL STATEMENTS ANYWHERE IN THIS FUNCTION --- OTHERWISE ALL OF THE SQL STATEMENTS AFTER THE FIRST ONE OF THESE, WILL NOT WORK

            If li_currBuild = 1 Then
                bool_forceTests = True

            End If

            ' When the stored build matches the assembly build, the method returns False without
            ' touching the schema. Because an exception also returns False, a False result alone
            ' does not show which of the two happened.
            If li_currBuild = li_newBuild Then
                Return False
            End If

            ' Blocks are gated on their own fixed thresholds, not on li_newBuild. For example, a
            ' stored build of 30 with an assembly build of 40 still runs the blocks for 31, 34, 45
            ' and 59, and the stored build ends at 59. A block's statements run before its
            ' fp_UpdateAppVersion call, so a failure partway through leaves the previous threshold
            ' recorded, and the whole block runs again on the next call.
            If li_currBuild < 10 Then
                l_sql = "ALTER TABLE project_phase ADD start_date DATETIME NULL"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), l_sql)

                l_sql = "ALTER TABLE project_phase ADD end_date DATETIME NULL"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), l_sql)

                ' Records 10 as the stored build, so the two column additions above are not
                ' attempted again.
                fp_UpdateAppVersion(10)
            End If

            If li_currBuild < 25 Then
                l_sql = "ALTER TABLE report ADD mreports_param12 nvarchar(100) null"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), l_sql)

                fp_UpdateAppVersion(25)
            End If

            ' Wipes and reloads the system reports, prunes security rows that now point at missing
            ' reports, and then seeds default access to the fixed report id for every security
            ' group and every user.
            If li_currBuild < 31 Then
                Dim bool_canAddSystemReport As Boolean = False
                Dim rows_report_id As DataRowCollection
                Dim str_report_id As String = String.Empty

                'Delete current system report data and reload from OLEDB Source
                l_sql = "DELETE FROM report where flag_system=1 AND ISNULL(IsCustom,0) NOT IN (1, 3);"
                ' Rows with IsCustom 1 or 3 survive. ISNULL maps a NULL IsCustom to 0, so system
                ' rows with no IsCustom value are deleted as well.
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), l_sql)

                'Process will use OLEDB to query main source here, not sql query anymore......
                LoadMasterDBSettings("report")

                'delete annoying entries of 122 that should not be existing here - but still are because original script had the JOIN keyword in the wrong location
                l_sql = "DELETE FROM user_security_report WHERE report_id NOT IN (SELECT report_id from report) OR report_id = '00000122-0000-0000-0000-000000000000'; "
                ' This runs after the report table has been reloaded, so "NOT IN (SELECT report_id
                ' from report)" drops only access rows whose report is absent from the fresh data.
                ' It also removes every row for the fixed report id, so the count taken further
                ' down finds none for it and the per-user seeding always runs.
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), l_sql)

                'delete user access data (future stuff that has no client id - user will have to handle this stuff after now)
                l_sql = "DELETE FROM user_security_report WHERE ol_client_id IS NULL; "
                ' Removes every user access row without a client id. The rows seeded below all
                ' carry ol_client_id 1, so they are not caught by this filter on a later run.
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), l_sql)

                'delete group security for reports not imported 
                l_sql = "DELETE FROM Security_Group_Report WHERE report_id NOT IN (SELECT report_id FROM report)  OR report_id = '00000122-0000-0000-0000-000000000000'; "
                ' As with the user rows, all group rows for the fixed report id are deleted here.
                ' The count at the next step therefore returns 0, and the group seeding below runs
                ' whenever this statement succeeds.
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), l_sql)

                'If system security missing, add 1 record for the basic reports
                l_sql = "SELECT COUNT(*) FROM security_group_report WHERE report_id = '00000122-0000-0000-0000-000000000000';"
                ' The count decides whether default group access is seeded. After the delete above
                ' it is 0 unless another writer adds rows in between.
                Dim li_reportCount As Integer = gf_ExecuteQueryScalar(l_sql, HttpContext.Current.Session("cnGlobal"))

                'Transfer report table record ids to security group report table
                rows_report_id = gf_GetDataRows("SELECT report_id FROM report where report_id = '00000122-0000-0000-0000-000000000000' ORDER BY report_id ;")
                str_report_id = String.Empty
                If li_reportCount = 0 Then
                    Dim rows_security_group As DataRowCollection
                    rows_security_group = gf_GetDataRows("SELECT * FROM security_group;")

                    ' Produces one insert per security group per fetched report row. For example,
                    ' 3 groups and 1 matching report row give 3 new security_group_report rows,
                    ' each with is_allowed 1 and ol_client_id 1.
                    For i = 0 To rows_security_group.Count - 1
                        For r = 0 To rows_report_id.Count - 1
                            Dim li_count As Integer = 0
                            If Not rows_report_id Is Nothing AndAlso rows_report_id.Count > 0 Then
                                li_count = 1
                            End If
                            If CBool(li_count) Then
                                ' A null or blank report id is not skipped. It is replaced with
                                ' the text form of Guid.Empty, so a row is still inserted for that
                                ' group.
                                If rows_report_id(r)("report_id") Is DBNull.Value OrElse rows_report_id(r)("report_id").ToString = "" Then
                                    bool_canAddSystemReport = False
                                Else
                                    bool_canAddSystemReport = True
                                End If
                                If bool_canAddSystemReport Then
                                    str_report_id = rows_report_id(r)("report_id").ToString

                                Else
                                    str_report_id = System.Guid.Empty.ToString
                                End If
                            End If
                            'Define Security Group Report access
                            l_sql = "INSERT INTO security_group_report (security_group_report_id, report_id, security_group_id, is_allowed, ol_client_id) "
                            ' Each inserted row gets a freshly generated GUID as its key, so
                            ' reseeding on a later run does not collide with existing keys.
                            l_sql &= " VALUES ('" & System.Guid.NewGuid.ToString & "',"
                            l_sql &= "'" & str_report_id & "',"
                            l_sql &= "'" & rows_security_group(i)("security_group_id").ToString & "',"
                            l_sql &= "1,"
                            l_sql &= "1);"
                            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), l_sql)
                        Next
                    Next

                End If

                'If system report security missing, add 1 record for the basic reports
                l_sql = "SELECT COUNT(*) FROM user_security_report WHERE report_id = '00000122-0000-0000-0000-000000000000';"
                ' Reuses the counter for the user table. The earlier delete of the fixed report id
                ' means this normally returns 0 as well.
                li_reportCount = gf_ExecuteQueryScalar(l_sql, HttpContext.Current.Session("cnGlobal"))

                If li_reportCount = 0 Then
                    Dim lrows_users As DataRowCollection
                    Dim ls_user_id As String = String.Empty
                    ' Loads every user ordered by id. Each user receives one access row per
                    ' fetched report row, so with 5 users and 1 report row, 5 rows are inserted.
                    lrows_users = gf_GetDataRows("SELECT user_id FROM user_table ORDER BY user_id;")

                    For i = 0 To lrows_users.Count - 1
                        'Determine User ID
                        If lrows_users(i)("user_id") Is DBNull.Value OrElse lrows_users(i)("user_id").ToString = "" Then
                            bool_canAddSystemReport = False
                        Else
                            bool_canAddSystemReport = True
                        End If
                        If bool_canAddSystemReport Then
                            ls_user_id = lrows_users(i)("user_id").ToString
                        Else
                            ' A blank or null user id is not skipped. The row is assigned to the
                            ' user id stored in the current session under "gs_user_id", which must
                            ' therefore be set whenever such users exist.
                            ls_user_id = HttpContext.Current.Session("gs_user_id").ToString
                        End If

                        'Determine Report ID
                        For r = 0 To rows_report_id.Count - 1
                            Dim li_count As Integer = 0
                            If Not rows_report_id Is Nothing AndAlso rows_report_id.Count > 0 Then
                                li_count = 1
                            End If
                            If CBool(li_count) Then
                                If rows_report_id(r)("report_id") Is DBNull.Value OrElse rows_report_id(r)("report_id").ToString = "" Then
                                    bool_canAddSystemReport = False
                                Else
                                    bool_canAddSystemReport = True
                                End If
                                If bool_canAddSystemReport Then
                                    str_report_id = rows_report_id(r)("report_id").ToString
                                Else
                                    str_report_id = System.Guid.Empty.ToString
                                End If
                            End If
                            'Define User Report access
                            l_sql = "INSERT INTO user_security_report (users_security_report_id, report_id, user_id, is_allowed, ol_client_id, is_custom) "
                            ' Mirrors the group insert, but the key column here is
                            ' users_security_report_id and is_custom is written as NULL. Keeping
                            ' is_custom NULL and ol_client_id 1 matters because the deletes above
                            ' filter on those columns.
                            l_sql &= " VALUES ('" & System.Guid.NewGuid.ToString & "',"
                            l_sql &= "'" & str_report_id & "',"
                            l_sql &= "'" & ls_user_id & "',"
                            l_sql &= "1,"
                            l_sql &= "1,"
                            l_sql &= "NULL);"
                            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), l_sql)
                        Next

                    Next

                End If


                ' Recorded only after both seeding passes finish, so a failure in either pass
                ' makes the whole report reload and security rebuild run again next time.
                fp_UpdateAppVersion(31)
            End If


            If li_currBuild < 34 Then

                l_sql = "ALTER TABLE transaction_table ADD reference_no nvarchar(20) null"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), l_sql)

                fp_UpdateAppVersion(34)
            End If


            If li_currBuild < 45 Then
                ' Adds four optional path columns to ol_client. Each ALTER is a separate call, so
                ' a failure on one leaves the earlier ones applied and the stored build still at
                ' 34.
                l_sql = "ALTER TABLE ol_client ADD report_header_Path VARCHAR(500) NULL;"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), l_sql)

                l_sql = "ALTER TABLE ol_client ADD report_footer_Path VARCHAR(500) NULL;"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), l_sql)

                l_sql = "ALTER TABLE ol_client ADD invoice_header_Path VARCHAR(500) NULL;"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), l_sql)

                l_sql = "ALTER TABLE ol_client ADD invoice_footer_Path VARCHAR(500) NULL;"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), l_sql)

                fp_UpdateAppVersion(45)
            End If


            If li_currBuild < 59 Then
                'Delete current system report data and reload from OLEDB Source
                l_sql = "DELETE FROM report where flag_system=1 AND ISNULL(IsCustom,0) NOT IN (1, 3);"
                ' Repeats the system-report wipe and reload from block 31, but without rebuilding
                ' any security rows.
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), l_sql)

                LoadMasterDBSettings("report")

                fp_UpdateAppVersion(59)
            End If

        Catch ex As Exception
            ' Any exception abandons the remaining blocks and is discarded. The stored build stays
            ' at the last threshold recorded, so the next call resumes from the block that failed.
            Return False
        End Try
        Return True
    End Function
    Private Shared Function fp_MarkBillFlagForParents()
        Dim lrows_data As New DataTable

        ' Selects visible invoice line items whose phase has a parent phase, joining line items to
        ' project_phase by project_phase_id.
        Dim l_sql As String = "select invoice_lineitem_id, phase_name, il.flag_show_on_invoice, invoice_id, parent_id from invoice_lineitems IL INNER JOIN project_phase PP ON IL.project_phase_id = PP.project_phase_id WHERE parent_id IS NOT NULL  AND il.flag_show_on_invoice = 1"
        lrows_data = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), l_sql)

    End Function

    Private Shared Function fp_CheckMissingParents()
        Dim lrows_data As New DataTable

        ' Picks line items on invoices whose is_legacy_invoice is NULL and whose phase has a
        ' parent. The leading parent_id column comes from project_phase, while invoice_id and
        ' project_id are read from the IL.* columns.
        Dim l_sql As String = "Select parent_id, IL.* from project_phase PP INNER JOIN invoice_lineitems IL ON pp.project_phase_id = IL.project_phase_id WHERE invoice_id IN(select INVOICE_ID from invoice IL where is_legacy_invoice IS NULL) AND parent_id IS NOT NULL"
        lrows_data = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), l_sql)
        For Each row As DataRow In lrows_data.Rows
            ' Each qualifying child line item asks for its parent phase to be present on the same
            ' invoice. Several children of one parent trigger repeated calls, but only the first
            ' one inserts, because of the count check inside.
            fp_InsertMissingParent(row("parent_id").ToString, row("invoice_id").ToString, row("project_id").ToString)
        Next
    End Function

    Private Shared Function fp_InsertMissingParent(ByVal pPhaseId As String, ByVal pInvId As String, ByVal pProject_id As String)
        Dim lrows_data As New DataTable
        Dim lcmd_get As New SqlClient.SqlCommand
        Dim myReader As SqlClient.SqlDataReader
        ' Checks whether the given phase already has a line item on the given invoice. When one
        ' exists the method does nothing, which also ends the upward recursion.
        Dim l_sql = "SELECT count(invoice_lineitem_id) FROM invoice_lineitems WHERE project_phase_id = '" & pPhaseId & "' AND invoice_id = '" & pInvId & "'"
        ' The scalar is compared with the text "0", so this branch is entered only when the phase
        ' has no line item on that invoice.
        If gf_ExecuteQueryScalar(l_sql, HttpContext.Current.Session("cnGlobal")) = "0" Then
            ' Builds the parent from its children's line items on this invoice. Money columns are
            ' summed, and the percentages are averaged with clc_budget_fees_fixed as the weight.
            ' For example, budgets of 100 and 300 with bill percents 50 and 10 give
            ' (50*100+10*300)/400 = 20. clc_invoiced_percent is the invoiced-to-budget ratio, so
            ' 200 of 400 gives 0.5. A total budget of 0 makes all four percentages 0 instead of
            ' dividing by zero.
            l_sql = "Select ISNULL(SUM(ISNULL(amount, 0)), 0) AS amount, ISNULL(SUM(ISNULL(IL.clc_budget_fees_fixed,0)), 0) AS clc_budget_fees_fixed, ISNULL(SUM(ISNULL(IL.invoice_bill_fees,0)), 0) AS invoice_bill_fees, ISNULL(SUM(ISNULL(IL.clc_invoiced_fees_remaining,0)), 0) AS clc_invoiced_fees_remaining, ISNULL(SUM(ISNULL(IL.clc_invoiced_fees_fixed,0)), 0) AS clc_invoiced_fees_fixed," &
            "CASE WHEN SUM(ISNULL(IL.clc_budget_fees_fixed,0)) > 0 THEN SUM(ISNULL(IL.invoice_bill_percent, 0) * ISNULL(IL.clc_budget_fees_fixed, 0)) / SUM(ISNULL(IL.clc_budget_fees_fixed,0)) ELSE 0 END AS invoice_bill_percent, " &
            "CASE WHEN SUM(ISNULL(IL.clc_budget_fees_fixed,0)) > 0 THEN SUM(ISNULL(IL.clc_budget_percent, 0) * ISNULL(IL.clc_budget_fees_fixed, 0)) / SUM(ISNULL(IL.clc_budget_fees_fixed,0)) ELSE 0 END AS clc_budget_percent, " &
            "CASE WHEN SUM(ISNULL(IL.clc_budget_fees_fixed,0)) > 0 THEN SUM(ISNULL(IL.clc_actual_percent, 0) * ISNULL(IL.clc_budget_fees_fixed, 0)) / SUM(ISNULL(IL.clc_budget_fees_fixed,0)) ELSE 0 END AS clc_actual_percent, " &
            "CASE WHEN SUM(ISNULL(IL.clc_budget_fees_fixed,0)) > 0 THEN SUM(ISNULL(IL.clc_invoiced_fees_fixed,0)) / SUM(ISNULL(IL.clc_budget_fees_fixed,0)) ELSE 0 END AS clc_invoiced_percent from project_phase PP INNER JOIN invoice_lineitems IL ON pp.project_phase_id = IL.project_phase_id WHERE invoice_id = @invId AND parent_id = @phaseId"
            With lcmd_get
                .CommandText = l_sql
                .Connection = HttpContext.Current.Session("cnGlobal")
                ' The @phaseId parameter stays attached to the command, and it is reused by the
                ' ExecuteScalar below after the command text changes.
                .Parameters.AddWithValue("@invId", pInvId)
                .Parameters.AddWithValue("@phaseId", pPhaseId)
                myReader = lcmd_get.ExecuteReader()
            End With
            ' The aggregate has no GROUP BY, so it returns exactly one row even when no children
            ' match. In that case every value is 0.
            If (myReader.HasRows) Then
                myReader.Read()
                Dim l_sqlInsert = "INSERT INTO invoice_lineitems(invoice_lineitem_id, project_id, invoice_id, ol_client_id, project_phase_id, amount, clc_budget_percent, clc_budget_fees_fixed, clc_actual_percent, clc_invoiced_percent, clc_invoiced_fees_fixed, invoice_bill_percent, invoice_bill_fees, clc_invoiced_fees_remaining, node_expanded_for_billing, flag_show_on_invoice) VALUES ('"
                ' The reader values are concatenated straight into the INSERT. The new parent line
                ' is written with ol_client_id 1, node_expanded_for_billing 1 and
                ' flag_show_on_invoice 1.
                l_sql = l_sqlInsert & System.Guid.NewGuid.ToString & "', '" & pProject_id & "', '" & pInvId & "', 1, '" & pPhaseId & "', " & "" & myReader("amount") & "," & myReader("clc_budget_percent") & ", " & myReader("clc_budget_fees_fixed") & ", " & myReader("clc_actual_percent") & ", " & "" & myReader("clc_invoiced_percent") & "," & myReader("clc_invoiced_fees_fixed") & ", " & myReader("invoice_bill_percent") & ", " & myReader("invoice_bill_fees") & ", " & "" & myReader("clc_invoiced_fees_remaining") & ", 1, 1)"
                ' The reader is closed before further commands run on the same session connection,
                ' which an open reader would otherwise keep busy.
                myReader.Close()
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), l_sql)
                l_sql = "Select parent_id from project_phase PP WHERE project_phase_id = @phaseId"
                lcmd_get.CommandText = l_sql
                ' Fetches the parent of the phase just inserted. A NULL parent_id comes back as
                ' DBNull, whose ToString is "", and that stops the recursion.
                Dim l_parentID = lcmd_get.ExecuteScalar().ToString
                If l_parentID <> "" Then
                    ' Recurses one level up with the same invoice and project. The climb ends at
                    ' the root phase or at the first ancestor that already has a line item on the
                    ' invoice.
                    fp_InsertMissingParent(l_parentID, pInvId, pProject_id)
                End If
            End If
        End If
    End Function
    Private Shared Function fp_CorrectAmount(ByVal phaseid As String) As Boolean
        Dim lrows_data As DataTable
        ' This first query covers the great-grandchildren of phaseid. Because the aggregate has no
        ' GROUP BY, it returns one row: the total amount of that level's line items, plus the
        ' lexically greatest parent, project, invoice and phase ids among its rows.
        Dim l_sql As String = "Select ISNULL(SUM(amount),0)  as amount, max(convert(varchar(100),pp.parent_id)) as parent_id, max(convert(varchar(100),pp.project_id)) as project_id,  max(convert(varchar(100),il.invoice_id)) as invoice_id, max(convert(varchar(100),pp.project_phase_id)) as project_phase_id  from project_phase pp  left join invoice_lineitems il on il.project_phase_id = pp.project_phase_id  where pp.project_phase_id in( SELECT project_phase_id from project_phase WHERE parent_id IN ( SELECT project_phase_id from project_phase WHERE parent_id IN(SELECT project_phase_id from project_phase WHERE parent_id ='" & phaseid & "') ))  ;"
        lrows_data = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), l_sql)
        If Not lrows_data Is Nothing AndAlso lrows_data.Rows.Count > 0 Then
            fp_InsertData(lrows_data.Rows(0))
        End If

        ' Runs the same aggregate for the grandchild level. It comes after the deeper level, so
        ' any line item that fp_InsertData has just added is included in this sum.
        l_sql = "Select ISNULL(SUM(amount),0) as amount, max(convert(varchar(100),pp.parent_id)) as parent_id, max(convert(varchar(100),pp.project_id)) as project_id, max(convert(varchar(100),il.invoice_id)) as invoice_id, max(convert(varchar(100),pp.project_phase_id)) as project_phase_id  from project_phase pp  left join invoice_lineitems il on il.project_phase_id = pp.project_phase_id  where pp.project_phase_id in(  SELECT project_phase_id from project_phase WHERE parent_id IN(SELECT project_phase_id from project_phase WHERE parent_id ='" & phaseid & "')) ;"
        lrows_data = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), l_sql)
        If Not lrows_data Is Nothing AndAlso lrows_data.Rows.Count > 0 Then
            fp_InsertData(lrows_data.Rows(0))
        End If
        ' The last pass covers the direct children of phaseid. Its parent_id is phaseid itself, so
        ' phaseid's own line items are the ones compared and topped up.
        l_sql = "Select ISNULL(SUM(amount),0) as amount, max(convert(varchar(100),pp.parent_id)) as parent_id, max(convert(varchar(100),pp.project_id)) as project_id,  max(convert(varchar(100),il.invoice_id)) as invoice_id, max(convert(varchar(100),pp.project_phase_id)) as project_phase_id  from project_phase pp  left join invoice_lineitems il on il.project_phase_id = pp.project_phase_id  where pp.project_phase_id in(  SELECT project_phase_id from project_phase WHERE parent_id ='" & phaseid & "')  ;"
        lrows_data = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), l_sql)
        If Not lrows_data Is Nothing AndAlso lrows_data.Rows.Count > 0 Then
            fp_InsertData(lrows_data.Rows(0))
        End If
    End Function
    Private Shared Sub fp_InsertData(ByVal pRow As DataRow)
        ' Concatenating with "" turns a DBNull parent_id into "", so a level without a parent is
        ' skipped.
        If pRow("parent_id") & "" <> "" Then
            ' Sums the line items that belong to the parent phase. If the parent has none, ISNULL
            ' gives an amount of 0 and the max of project_phase_id is NULL.
            Dim l_sql = "SELECT ISNULL(SUM(amount),0) amount, max(convert(varchar(100),project_phase_id)) AS project_phase_id, max(convert(varchar(100),project_id)) AS  project_id, max(convert(varchar(100),invoice_id)) AS invoice_id FROM invoice_lineitems WHERE project_phase_id = '" & pRow("parent_id") & "';"
            Dim lrows_data As DataTable = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), l_sql)
            If Not lrows_data Is Nothing AndAlso lrows_data.Rows.Count > 0 Then
                ' Adds a balancing line so that parent and child totals match, always with a
                ' positive amount. For example, children totalling 500 against a parent total of
                ' 300 add 200 to the parent. Children totalling 300 against a parent total of 500
                ' add 200 to the child phase held in pRow. Equal totals insert nothing.
                If pRow("amount") > lrows_data.Rows(0)("amount") Then
                    If lrows_data.Rows(0)("project_phase_id") & "" = "" Then
                        ' The parent has no line items at all, so the child's row is passed with
                        ' the flag that makes the insert use its parent_id as the phase.
                        fp_Insert_InvLineItem(pRow, Math.Abs(lrows_data.Rows(0)("amount") - pRow("amount")), True)
                    Else
                        fp_Insert_InvLineItem(lrows_data.Rows(0), Math.Abs(pRow("amount") - lrows_data.Rows(0)("amount")))
                    End If
                ElseIf pRow("amount") < lrows_data.Rows(0)("amount") Then
                    fp_Insert_InvLineItem(pRow, Math.Abs(lrows_data.Rows(0)("amount") - pRow("amount")))
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Inserts a hidden line item (flag_show_on_invoice 0) with ol_client_id 2 and no invoice_id.
    ''' Both amount and clc_invoiced_fees_fixed are set to the difference. The flag only chooses
    ''' whether the row's parent_id or its project_phase_id becomes the phase.
    ''' </summary>
    Private Shared Sub fp_Insert_InvLineItem(ByVal pRow As DataRow, ByVal pDiff As Decimal, Optional ByVal isMissingParent As Boolean = False)
        Dim l_sql = ""
        If isMissingParent Then
            l_sql = "INSERT INTO invoice_lineitems (invoice_lineitem_id,project_id,ol_client_id,project_phase_id,amount,clc_invoiced_fees_fixed, flag_show_on_invoice)VALUES('" & System.Guid.NewGuid.ToString & "','" & pRow("project_id").ToString & "',2,'" & pRow("parent_id").ToString & "','" & CStr(pDiff) & "','" & CStr(pDiff) & "', 0);"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), l_sql)
        Else
            l_sql = "INSERT INTO invoice_lineitems (invoice_lineitem_id,project_id,ol_client_id,project_phase_id,amount,clc_invoiced_fees_fixed, flag_show_on_invoice)VALUES('" & System.Guid.NewGuid.ToString & "','" & pRow("project_id").ToString & "',2,'" & pRow("project_phase_id").ToString & "','" & CStr(pDiff) & "','" & CStr(pDiff) & "', 0);"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), l_sql)
        End If

    End Sub
    Private Shared Function fp_UpdateChildren(ByVal pParentId As String)
        Dim lrows_data As New DataTable
        Try
            ' Captures the children that still have a blank display name before the UPDATE fills
            ' them in. After the update they would no longer match, and the recursion would have
            ' nothing to walk.
            Dim l_sql = "SELECT phase_name, project_phase_id FROM project_phase WHERE ISNULL(clc_display_phasename, '') = '' AND parent_id ='" & pParentId & "'"
            lrows_data = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), l_sql)
            ' Each child's display name becomes its parent's display name, a colon and its own
            ' name. For example, a parent shown as "Design" with a child "Walls" gives
            ' "Design:Walls", and that child's child "North" becomes "Design:Walls:North" one call
            ' deeper. If the parent's display name is NULL, SQL Server's default null
            ' concatenation leaves the child's name NULL too.
            l_sql = "UPDATE pp1 SET pp1.clc_display_phasename = pp2.clc_display_phasename + ':' + pp1.phase_name FROM project_phase PP1 INNER JOIN project_phase PP2 ON pp1.parent_id=pp2.project_phase_id WHERE pp1.parent_id ='" & pParentId & "'"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), l_sql)
            If Not lrows_data Is Nothing AndAlso lrows_data.Rows.Count > 0 Then
                For Each row As DataRow In lrows_data.Rows
                    ' Recurses depth-first into every child captured above. An exception at any
                    ' level is caught inside that call and does not reach its caller.
                    fp_UpdateChildren(row("project_phase_id").ToString)
                Next
            End If
        Catch ex As Exception

        End Try
    End Function

    Private Shared Sub fp_CreateIndex()
        Dim l_sql As String = ""
        'create index for modifydate
        l_sql = "IF NOT EXISTS (SELECT name FROM sysindexes WHERE name = 'pk_Project_modifydate')"
        l_sql &= " CREATE INDEX pk_Project_modifydate ON Project(modify_date);"

        l_sql = "IF NOT EXISTS (SELECT name FROM sysindexes WHERE name = 'pk_Project_modifydate')"
        l_sql &= " CREATE INDEX pk_Project_modifydate ON Project(modify_date);"
        ' Each index statement checks sysindexes for the index name first, so running this again
        ' creates only the indexes that are still missing.
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), l_sql)

        'create index for Project createdate
        l_sql = "IF NOT EXISTS (SELECT name FROM sysindexes WHERE name = 'pk_Project_createdate')"
        l_sql &= " CREATE INDEX pk_Project_createdate ON Project(create_date);"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), l_sql)

        'create index for timeexpense createdate
        l_sql = "IF NOT EXISTS (SELECT name FROM sysindexes WHERE name = 'pk_timeexpense_createdate')"
        l_sql &= " CREATE INDEX pk_timeexpense_createdate ON time_expense(create_date);"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), l_sql)

        'create index for timeExpense start_time
        l_sql = "IF NOT EXISTS (SELECT name FROM sysindexes WHERE name = 'pk_timeExpense_starttime')"
        l_sql &= " CREATE INDEX pk_timeExpense_starttime ON time_expense(start_time);"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), l_sql)

        'create index for timeExpense end_time
        l_sql = "IF NOT EXISTS (SELECT name FROM sysindexes WHERE name = 'pk_timeExpense_endtime')"
        l_sql &= " CREATE INDEX pk_timeExpense_endtime ON time_expense(end_time);"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), l_sql)

        'create index for timeExpense approveddate
        l_sql = "IF NOT EXISTS (SELECT name FROM sysindexes WHERE name = 'pk_timeExpense_approveddate')"
        l_sql &= " CREATE INDEX pk_timeExpense_approveddate ON time_expense(approved_date);"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), l_sql)

        'create index for timeExpense startdatetime
        l_sql = "IF NOT EXISTS (SELECT name FROM sysindexes WHERE name = 'pk_timeExpense_startdatetime')"
        l_sql &= " CREATE INDEX pk_timeExpense_startdatetime ON time_expense(start_datetime);"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), l_sql)

        'create index for timeExpense enddatetime
        l_sql = "IF NOT EXISTS (SELECT name FROM sysindexes WHERE name = 'pk_timeExpense_enddatetime')"
        l_sql &= " CREATE INDEX pk_timeExpense_enddatetime ON time_expense(end_datetime);"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), l_sql)

        'create index for timeExpense slipdate
        l_sql = "IF NOT EXISTS (SELECT name FROM sysindexes WHERE name = 'pk_timeExpense_slipdate')"
        l_sql &= " CREATE INDEX pk_timeExpense_slipdate ON time_expense(slip_date);"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), l_sql)

        'create index for Invoice invoicedate
        l_sql = "IF NOT EXISTS (SELECT name FROM sysindexes WHERE name = 'pk_Invoice_invoice_date')"
        l_sql &= " CREATE INDEX pk_Invoice_invoice_date ON Invoice(invoice_date);"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), l_sql)
    End Sub

    Private Shared Sub fp_UpdateAppVersion(ByVal pUpdateBuild As Integer)
        Dim l_sql As String = String.Empty
        Dim ls_id As String = String.Empty

        ' Reads the ol_client id so that the UPDATE targets that row. For example, passing 34
        ' stores 34, and the next ApplySchemaPatches call skips the blocks for 10, 25, 31 and 34.
        ls_id = gf_ExecuteQueryScalar("SELECT id FROM ol_client;", HttpContext.Current.Session("cnGlobal"))

        l_sql = "UPDATE ol_client "
        l_sql &= "SET minor_version = " & pUpdateBuild & ""
        l_sql &= " WHERE id = '" & ls_id & "';"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), l_sql)

    End Sub

    Private Shared Sub LoadMasterDBSettings(ByRef sTableName As String, Optional whereClause As String = "")
        Dim myConn As SqlClient.SqlConnection = Nothing
        Dim myCmd As SqlClient.SqlCommand = Nothing
        Dim oleDBConn As OleDb.OleDbConnection = Nothing
        Dim sqlCmdBuilder As SqlClient.SqlCommandBuilder = Nothing
        Dim mySQLDataAdapter As SqlClient.SqlDataAdapter = Nothing
        Dim myDataSet As DataSet = Nothing
        Dim dtOleDBData As DataTable
        Dim sCommand As String
        Dim sOleDBPath As String
        Dim sConnString As String

        Try
            ' Uses a new SQL connection built from the SQLNative connection string rather than the
            ' session's "cnGlobal" connection. The copy therefore runs on its own connection,
            ' which is closed in Finally.
            myConn = New SqlClient.SqlConnection(New SQLNative().ConnectionString)

            myCmd = New SqlClient.SqlCommand
            myCmd.Connection = myConn

            ' The session value "AOCommandTimeOut", when present, sets the timeout on myCmd only.
            ' The adapter below builds its own command.
            If Not HttpContext.Current.Session("AOCommandTimeOut") Is Nothing Then
                myCmd.CommandTimeout = HttpContext.Current.Session("AOCommandTimeOut")
            End If

            myConn.Open()

            'Open the connection to the master database
            sOleDBPath = HttpContext.Current.Server.MapPath(".") & _
                "\Setting\MasterDB.cdb"

            sConnString = ""
            ' The source is a database file under a Setting folder beneath the path that MapPath
            ' resolves for ".", opened through the ACE OLE DB provider.
            sConnString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & sOleDBPath & ""

            oleDBConn = New OleDb.OleDbConnection(sConnString)
            oleDBConn.Open()

            sCommand = ""
            ' The table name and the optional whereClause are joined with a space, so any filter
            ' passed in must start with WHERE.
            sCommand = "SELECT * FROM " & sTableName & " " & whereClause & ";"
            dtOleDBData = gf_GetDataTableOLEDB(sCommand, oleDBConn)

            'Trick the DB Access to believe that its already added with an identical record
            sCommand = "SELECT * FROM " & sTableName & " WHERE 1=2;"
            myDataSet = New DataSet
            ' "WHERE 1=2" returns no rows but gives the adapter the target table's columns. From
            ' these, SqlCommandBuilder can generate the INSERT command used by Update.
            mySQLDataAdapter = New SqlClient.SqlDataAdapter(sCommand, myConn)
            sqlCmdBuilder = New SqlClient.SqlCommandBuilder(mySQLDataAdapter)
            mySQLDataAdapter.Fill(myDataSet, sTableName)

            ' Each source row is added by position from its ItemArray. The settings table must
            ' therefore have the same column count and order as the SQL table. Rows added this way
            ' are marked Added, so Update inserts each one.
            For i As Integer = 0 To dtOleDBData.Rows.Count - 1
                Dim oRow As Object() = dtOleDBData.Rows(i).ItemArray
                myDataSet.Tables(sTableName).Rows.Add(oRow)
                oRow = Nothing
            Next

            'Finally Update the table
            Try
                ' Errors while inserting are swallowed here. They never reach ApplySchemaPatches,
                ' so the calling block still records its build even if some report rows were not
                ' inserted.
                mySQLDataAdapter.Update(myDataSet, sTableName)
            Catch
                'do nothing
            End Try

            ' Leaves the Try directly; the Finally block still runs and releases every object
            ' created above.
            Exit Try
        Catch ex As Exception
            Throw ex
        Finally
            ' Each object is released only if it was created, so a failure partway through setup,
            ' such as the OLE DB file failing to open, still closes the SQL connection opened
            ' earlier.
            If Not (oleDBConn Is Nothing) Then
                oleDBConn.Close()
                oleDBConn.Dispose()

            End If
            If Not (myCmd Is Nothing) Then
                myCmd.Dispose()
            End If
            If Not (sqlCmdBuilder Is Nothing) Then
                sqlCmdBuilder.Dispose()
            End If
            If Not (myDataSet Is Nothing) Then
                myDataSet.Dispose()
            End If
            If Not (mySQLDataAdapter Is Nothing) Then
                mySQLDataAdapter.Dispose()
            End If
            If Not (myConn Is Nothing) Then
                myConn.Close()
                myConn.Dispose()
            End If
        End Try

    End Sub

End Class
