' Brings a client database up to the application's build by running numbered schema and data steps
' in ascending order. ApplySchemaPatches reads the stored build from ol_client.minor_version and
' runs each block whose threshold exceeds it. After most blocks it calls fp_UpdateAppVersion, so a
' later failure leaves the last finished step recorded. The report steps delete system reports,
' refill the report table from the Access file Setting\MasterDB.cdb through LoadMasterDBSettings,
' then run each report's stored script through ExecuteReportSQLAfterUpdate. Everything runs inside
' an HTTP request whose session holds the SQL connection under cnGlobal plus the client and user
' ids, and the private line-item helpers walk the project_phase tree to add parent rows and amount
' differences.
Imports System.IO
Imports System.Web
Imports System.Text.RegularExpressions
Public Class DeployDatabaseChanges

    ''' <summary>
    ''' Filled from the executing assembly's file version on each ApplySchemaPatches call. Being
    ''' Shared, these values are common to every request in the application, and only the build part
    ''' is compared with the stored build below.
    ''' </summary>
    Private Shared ls_CurrentAppVersion As String = String.Empty
    Private Shared li_newMajor As Int32 = 0
    Private Shared li_newMinor As Int32 = 0
    Private Shared li_newBuild As Int32 = 0
    Private Shared li_newRevision As Int32 = 0

    ''' <summary>
    ''' Returns True when all pending steps ran. Returns False both when the stored build already
    ''' equals the assembly's build part and when any step throws, so the result alone does not
    ''' separate those cases. Example: a stored build of 30 skips the 10 and 25 blocks and runs
    ''' every block from 31 onward, in order.
    ''' </summary>
    Public Shared Function ApplySchemaPatches() As Boolean
        ls_CurrentAppVersion = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileVersion
        li_newMajor = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileMajorPart
        li_newMinor = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileMinorPart
        li_newBuild = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileBuildPart
        li_newRevision = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FilePrivatePart

        Dim bl_APBtn As Boolean = False
        Dim ls_SQL As String = String.Empty
        Try
            ' Read once. Every threshold test below compares against this starting value, even
            ' though the blocks write newer numbers to the same column as they go.
            Dim iCurBuildNo As Int32 = mdlData.gf_ExecuteQueryScalar("SELECT minor_version FROM ol_client;", HttpContext.Current.Session("cnGlobal"), "Integer")

            If iCurBuildNo = 1 Then
                bl_APBtn = True
            End If

            ' Only exact equality stops here. A stored build greater than the assembly's, such as
            ' 140, passes this test, falls below no threshold in this method and returns True.
            If iCurBuildNo = li_newBuild Then
                'No need to execute the script no new build is available
                Return False
            End If

            ' Thresholds are cumulative: a database at build 5 runs this block and every one after
            ' it.
            If iCurBuildNo < 10 Then
                ' The new columns allow NULL, so existing phase rows need no value.
                ls_SQL = "ALTER TABLE project_phase ADD start_date DATETIME NULL"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SQL)
                ls_SQL = "ALTER TABLE project_phase ADD end_date DATETIME NULL"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SQL)

                ' Recording the step right after its statements means that if a later block fails,
                ' 10 stays stored and the next run starts after this step.
                fp_UpdateAppVersion(10)
            End If

            If iCurBuildNo < 25 Then
                ls_SQL = "ALTER TABLE report ADD mreports_param12 nvarchar(100) null"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SQL)

                fp_UpdateAppVersion(25)
            End If

            If iCurBuildNo < 31 Then
                'Redeploy the system reports from the master settings database
                ls_SQL = "ALTER TABLE report ADD SPExeCommand text NULL;"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SQL)

                'Delete[non custom] old reports
                ls_SQL = "DELETE FROM report where flag_system=1 AND ISNULL(IsCustom,0) NOT IN (1, 3);"
                ' System reports whose IsCustom is 1 or 3 are kept. A NULL IsCustom counts as 0,
                ' so those rows are deleted.
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SQL)
                'Load reports from Setting/MasterDB.cdb
                LoadMasterDBSettings("report")

                'Delete report permissions for non existing or custom reports
                ls_SQL = "DELETE FROM user_security_report WHERE report_id NOT IN (SELECT report_id from report) OR report_id = '00000122-0000-0000-0000-000000000000'; "
                ' Permissions are pruned after the reload, so rows pointing at reports the reload
                ' did not bring back are dropped. The named report id is also removed here and
                ' then granted again below to every group and user.
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SQL)

                ls_SQL = "DELETE FROM user_security_report WHERE ol_client_id IS NULL; "
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SQL)

                ls_SQL = "DELETE FROM Security_Group_Report WHERE report_id NOT IN (SELECT report_id FROM report)  OR report_id = '00000122-0000-0000-0000-000000000000'; "
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SQL)

                'Add report permissions for new reports
                Dim iCount As Integer
                ls_SQL = "SELECT COUNT(*) FROM security_group_report WHERE report_id = '00000122-0000-0000-0000-000000000000';"
                iCount = CInt(gf_ExecuteQueryScalar(ls_SQL, HttpContext.Current.Session("cnGlobal")))

                ' Holds zero or one row. When the master reload did not bring this report back,
                ' the inner loops run zero times and nothing is inserted.
                Dim drNews As DataRowCollection = gf_GetDataRows("SELECT report_id FROM report where report_id = '00000122-0000-0000-0000-000000000000' ORDER BY report_id ;")
                Dim ls_reportId As String = String.Empty

                If iCount = 0 Then
                    'Insert missing report ids in security_group_report table
                    Dim drGroup As DataRowCollection = gf_GetDataRows("SELECT * FROM security_group;")
                    ' Pairs every security group with the report row, giving one allowed
                    ' permission per group, written with ol_client_id 1.
                    For i As Integer = 0 To (drGroup.Count - 1)
                        For ir As Integer = 0 To (drNews.Count - 1)
                            If Not drNews Is Nothing AndAlso drNews.Count > 0 Then
                                If Not drNews(ir)("report_id") Is DBNull.Value AndAlso drNews(ir)("report_id").ToString <> "" Then
                                    ls_reportId = drNews(ir)("report_id").ToString
                                Else
                                    ' A NULL or empty report_id is written as the text of
                                    ' Guid.Empty.
                                    ls_reportId = Guid.Empty.ToString
                                End If
                            End If

                            ls_SQL = "INSERT INTO security_group_report (security_group_report_id, report_id, security_group_id, is_allowed, ol_client_id) "
                            ls_SQL &= " VALUES ('" & Guid.NewGuid.ToString & "',"
                            ls_SQL &= "'" & ls_reportId & "',"
                            ls_SQL &= "'" & drGroup(i)("security_group_id").ToString & "',"
                            ls_SQL &= "1,"
                            ls_SQL &= "1);"
                            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SQL)
                        Next
                    Next
                End If

                ls_SQL = "SELECT COUNT(*) FROM user_security_report WHERE report_id = '00000122-0000-0000-0000-000000000000';"
                iCount = CInt(gf_ExecuteQueryScalar(ls_SQL, HttpContext.Current.Session("cnGlobal")))

                If iCount = 0 Then
                    'Insert missing report ids in user_security_report table
                    Dim ls_userId As String = String.Empty
                    Dim drUser As DataRowCollection = gf_GetDataRows("SELECT user_id FROM user_table ORDER BY user_id;")
                    For i As Integer = 0 To (drUser.Count - 1)
                        If Not drUser(i)("user_id") Is DBNull.Value AndAlso drUser(i)("user_id").ToString <> "" Then
                            ls_userId = drUser(i)("user_id").ToString
                        Else
                            ' A user row with a NULL or empty id takes the session's gs_user_id
                            ' instead, so that session value must be present.
                            ls_userId = HttpContext.Current.Session("gs_user_id").ToString
                        End If

                        For ir As Integer = 0 To (drNews.Count - 1)
                            If Not drNews Is Nothing AndAlso drNews.Count > 0 Then
                                If Not drNews(ir)("report_id") Is DBNull.Value AndAlso drNews(ir)("report_id").ToString <> "" Then
                                    ls_reportId = drNews(ir)("report_id").ToString
                                Else
                                    ls_reportId = Guid.Empty.ToString
                                End If
                            End If
                            ' One allowed row per user for the report, with ol_client_id 1 and
                            ' is_custom left NULL.
                            ls_SQL = "INSERT INTO user_security_report (users_security_report_id, report_id, user_id, is_allowed, ol_client_id, is_custom) "
                            ls_SQL &= " VALUES ('" & Guid.NewGuid.ToString & "',"
                            ls_SQL &= "'" & ls_reportId & "',"
                            ls_SQL &= "'" & ls_userId & "',"
                            ls_SQL &= "1,"
                            ls_SQL &= "1,"
                            ls_SQL &= "NULL);"
                            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SQL)
                        Next
                    Next
                End If

                fp_UpdateAppVersion(31)
            End If

            If iCurBuildNo < 34 Then
                ls_SQL = "ALTER TABLE transaction_table ADD reference_no nvarchar(20) null"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SQL)

                fp_UpdateAppVersion(34)
            End If

            'Add new columns in ol_client Table for setting Header, Footer and Logo for report and invoice templates
            If iCurBuildNo < 45 Then
                ' Adds four nullable path columns, so the existing client row needs no value for
                ' them.
                ls_SQL = "ALTER TABLE ol_client ADD report_header_Path VARCHAR(500) NULL;"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SQL)

                ls_SQL = "ALTER TABLE ol_client ADD report_footer_Path VARCHAR(500) NULL;"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SQL)

                ls_SQL = "ALTER TABLE ol_client ADD invoice_header_Path VARCHAR(500) NULL;"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SQL)

                ls_SQL = "ALTER TABLE ol_client ADD invoice_footer_Path VARCHAR(500) NULL;"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SQL)

                fp_UpdateAppVersion(45)
            End If

            If iCurBuildNo < 75 Then
                'This process we added to keep track the current build number, this we can use for future deployments
            End If

            ' Copies site-published custom files into ReportCenter/Reports/Custom. Only files
            ' whose names this client's database knows are copied, and only when the target lacks
            ' them.
            If iCurBuildNo < 76 Then
                'copy custom reports from Report/Custom folders after the site publish to ReportCenter/Reports/Custom folder

                Dim ls_GetSystemCustomReportsSQL As String = "SELECT [report_id],[name],[title],[description],[sql_query],base_table_name,parent_id, 1 AS IsAdded, 0 AS IsInFolder FROM [report] WHERE [flag_system] = 0 AND ([IsCustom] <> 3 OR IsCustom IS NULL) AND [ol_client_id] = " & HttpContext.Current.Session("gs_ol_client") & " ORDER BY name; "
                Dim dt As DataTable = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), ls_GetSystemCustomReportsSQL)
                'Check and create ReportCenter/Reports/Custom folder if not exists
                If Not Directory.Exists(HttpContext.Current.Server.MapPath("ReportCenter/Reports/Custom")) Then
                    Directory.CreateDirectory(HttpContext.Current.Server.MapPath("ReportCenter/Reports/Custom"))
                    'Give full permission to the folder
                    Try
                        Dim MyDir As New DirectoryInfo(HttpContext.Current.Server.MapPath("ReportCenter/Reports/Custom"))
                        gp_ApplyFolderPermission(MyDir)
                    Catch ex As Exception

                    End Try
                End If

                'Copy custom reports
                If Directory.Exists(HttpContext.Current.Server.MapPath("Reports/Custom")) Then
                    ' When Reports/Custom is absent nothing is copied, but the block still records
                    ' build 76.
                    Dim di As String() = System.IO.Directory.GetFiles(HttpContext.Current.Server.MapPath("Reports/Custom"), "*.rpt")
                    Dim ls_reportName As String
                    If di.Length > 0 Then
                        For i As Integer = 0 To di.Length - 1
                            'Get the file name
                            ls_reportName = di(i).Substring((di(i).LastIndexOf("\") + 1), (di(i).Length - di(i).LastIndexOf("\") - 5))

                            'Check if ReportName Exists in system
                            Dim drCustomReports() As DataRow = dt.Select("name = '" & ls_reportName.Replace("'", "''") & "'")

                            ' Doubling single quotes keeps a name containing an apostrophe valid
                            ' inside the DataTable.Select filter. A file is copied only when its
                            ' bare name matches a report row.
                            If Not drCustomReports Is Nothing AndAlso drCustomReports.Length > 0 Then
                                ' A report already in the target folder is kept. A failed copy makes the
                                ' outer handler return False, and build 76 is not recorded.
                                If Not File.Exists(HttpContext.Current.Server.MapPath("ReportCenter/Reports/Custom/" & di(i).Substring(di(i).LastIndexOf("\") + 1))) Then File.Copy(di(i), HttpContext.Current.Server.MapPath("ReportCenter/Reports/Custom/" & di(i).Substring(di(i).LastIndexOf("\") + 1)))
                            End If

                        Next
                    End If
                    System.Array.Clear(di, 0, di.Length)

                    'Copy custom invoice templates
                    ls_reportName = ""
                    ' Selects this client's templates with is_invoice 2 that are not flagged as
                    ' system-folder items. A NULL is_system_folder counts as 0.
                    Dim ls_TemplateSQL As String = "SELECT [pref_document_template_id],[is_invoice],[file_description],[file_name],[file_title],[ol_client_id],[created_by_id],[modified_by_id], 1 AS IsAdded, 0 AS IsInFolder FROM [pref_document_template] WHERE ([is_invoice] = 2) AND ISNULL([is_system_folder],0) <> 1 AND [ol_client_id] = " & HttpContext.Current.Session("gs_ol_client") & " ORDER BY file_name; "
                    Dim dtTemp As DataTable = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), ls_TemplateSQL)
                    'Check and create ReportCenter/Reports/Custom folder if not exists

                    If Not Directory.Exists(HttpContext.Current.Server.MapPath("ReportCenter/Reports/Custom")) Then
                        Directory.CreateDirectory(HttpContext.Current.Server.MapPath("ReportCenter/Reports/Custom"))
                    End If

                    'Copy custom templates
                    Dim dInv As String() = System.IO.Directory.GetFiles(HttpContext.Current.Server.MapPath("Reports/Custom"), "*.rpc")
                    ' The .rpc files come from the same Reports/Custom folder and go to the same
                    ' target. They match on file_name using the name without its four-character
                    ' extension, so that column must hold the bare name.
                    If dInv.Length > 0 Then
                        For i As Integer = 0 To dInv.Length - 1
                            'Get the file name
                            ls_reportName = dInv(i).Substring((dInv(i).LastIndexOf("\") + 1), (dInv(i).Length - dInv(i).LastIndexOf("\") - 5))

                            'Check if the template exists in system
                            Dim drCustomReports() As DataRow = dtTemp.Select("file_name = '" & ls_reportName.Replace("'", "''") & "'")

                            If Not drCustomReports Is Nothing AndAlso drCustomReports.Length > 0 Then
                                If Not File.Exists(HttpContext.Current.Server.MapPath("ReportCenter/Reports/Custom/" & dInv(i).Substring(dInv(i).LastIndexOf("\") + 1))) Then File.Copy(dInv(i), HttpContext.Current.Server.MapPath("ReportCenter/Reports/Custom/" & dInv(i).Substring(dInv(i).LastIndexOf("\") + 1)))
                            End If
                        Next
                        dtTemp.AcceptChanges()
                    End If
                End If

                fp_UpdateAppVersion(76)
            End If
            If iCurBuildNo < 86 Then
                ' Dropping and recreating the index makes the step repeatable. The sys.indexes
                ' check matches the name on any table.
                ls_SQL = "IF EXISTS (SELECT name from sys.indexes WHERE name = N'EV_ProjID') DROP INDEX EV_ProjID ON Event; CREATE NONCLUSTERED INDEX EV_ProjID ON Event(project_id);"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SQL)
                fp_UpdateAppVersion(86)
            End If
            If iCurBuildNo < 89 Then
                ' Rows already renamed no longer match the WHERE, so running it again changes
                ' nothing.
                ls_SQL = "UPDATE security_privilege SET name = 'Access Billing Tab / Quick View' WHERE name = 'Access General Tab / Quick View';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SQL)
                fp_UpdateAppVersion(88)
            End If
            'Added a column leaderFilter
            If iCurBuildNo < 98 Then
                ls_SQL = "ALTER TABLE chartFilters ADD leaderFilter nvarchar(MAX) NULL;"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SQL)
                fp_UpdateAppVersion(98)
            End If
            'Add received_date column to Submittals Module in Submittals Table
            If iCurBuildNo < 99 Then
                '1.Add recieved_date column
                ls_SQL = "ALTER TABLE submittal ADD received_date DATETIME NULL;"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SQL)
                '2. Update the received_date as event_date
                ls_SQL = "UPDATE submittal SET received_date = event_date FROM submittal S " &
                         " INNER JOIN submittal_project SP ON S.submittal_id = SP.submittal_id LEFT JOIN" &
                         " event E ON S.submittal_id = E.submittal_id ;"
                ' The inner join limits the copy to submittals that appear in submittal_project.
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SQL)
                fp_UpdateAppVersion(99)
            End If

            If iCurBuildNo < 112 Then
                ls_SQL = "UPDATE report SET base_table_name ='time_expense' WHERE report_id = '00000028-0000-0000-0000-000000000000';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SQL)
                ls_SQL = "ALTER TABLE invoice ADD flag_DetailedDraft int NULL"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SQL)
            End If
            ' Records 117 with no statements of its own. Any database below 112 is also below 117,
            ' so the 112 statements are covered by this mark.
            If iCurBuildNo < 117 Then
                fp_UpdateAppVersion(117)
            End If

            'Add column in projectBill to mark detailed draft
            If iCurBuildNo < 119 Then
                ls_SQL = "ALTER TABLE project_bill ADD Flag_Show_Detailed_Draft int null;"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SQL)
                fp_UpdateAppVersion(119)
            End If

            If iCurBuildNo < 127 Then
                ls_SQL = "ALTER TABLE report ADD SPExeCommand text NULL;"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SQL)

                fp_UpdateAppVersion(127)
            End If

            If iCurBuildNo < 131 Then
                'Delete[non custom] old reports
                ls_SQL = "DELETE FROM report where flag_system=1 AND ISNULL(IsCustom,0) NOT IN (1, 3);"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SQL)
                'Load reports from Setting/MasterDB.cdb
                LoadMasterDBSettings("report")

                ' Runs after the reload, so each report's SPExeCommand script comes from the newly
                ' loaded rows. A script error propagates here and leaves 131 unrecorded.
                ExecuteReportSQLAfterUpdate()

                fp_UpdateAppVersion(131)
            End If

            Return True

        Catch ex As Exception
            ' An exception from any step lands here. The build written by the last completed step
            ' stays in ol_client.
            Return False
        End Try

    End Function
    Private Shared Function fp_MarkBillFlagForParents()
        Dim dt As New DataTable
        Dim ls_sql As String = "select invoice_lineitem_id, phase_name, il.flag_show_on_invoice, invoice_id, parent_id from invoice_lineitems IL INNER JOIN project_phase PP ON IL.project_phase_id = PP.project_phase_id WHERE parent_id IS NOT NULL  AND il.flag_show_on_invoice = 1"
        dt = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), ls_sql)

    End Function
    ''' <summary>
    ''' Walks every line item on invoices with a NULL is_legacy_invoice whose phase has a parent,
    ''' and asks fp_InsertMissingParent to fill that parent in. Siblings share a parent, and the
    ''' count check there stops the second call from inserting again.
    ''' </summary>
    Private Shared Function fp_CheckMissingParents()
        Dim dt As New DataTable
        Dim ls_sql As String = "Select parent_id, IL.* from project_phase PP INNER JOIN invoice_lineitems IL ON pp.project_phase_id = IL.project_phase_id WHERE invoice_id IN(select INVOICE_ID from invoice IL where is_legacy_invoice IS NULL) AND parent_id IS NOT NULL"
        dt = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), ls_sql)
        For Each drRow As DataRow In dt.Rows
            fp_InsertMissingParent(drRow("parent_id").ToString(), drRow("invoice_id").ToString(), drRow("project_id").ToString())
        Next

    End Function
    ''' <summary>
    ''' Creates a roll-up line item for phase pPhaseId on invoice pInvId when none exists, then
    ''' repeats for that phase's own parent. The chain fills upward until a phase already has a line
    ''' item or has no parent.
    ''' </summary>
    Private Shared Function fp_InsertMissingParent(ByVal pPhaseId As String, ByVal pInvId As String, ByVal pProject_id As String)
        Dim dt As New DataTable
        Dim cmdCheck As New SqlClient.SqlCommand
        Dim drCheck As SqlClient.SqlDataReader
        Dim ls_sql As String = "SELECT count(invoice_lineitem_id) FROM invoice_lineitems WHERE project_phase_id = '" & pPhaseId & "' AND invoice_id = '" & pInvId & "'"
        If gf_ExecuteQueryScalar(ls_sql, HttpContext.Current.Session("cnGlobal")) = "0" Then
            ' Percent columns are averages weighted by clc_budget_fees_fixed. For example,
            ' children with fixed fees 100 and 300 and bill percents 10 and 50 give (10*100 +
            ' 50*300) / 400 = 40, and a zero fee total yields 0. Because the aggregate has no
            ' GROUP BY, the query returns one row even when there are no children, with every sum
            ' then 0.
            ls_sql = "Select ISNULL(SUM(ISNULL(amount, 0)), 0) AS amount, ISNULL(SUM(ISNULL(IL.clc_budget_fees_fixed,0)), 0) AS clc_budget_fees_fixed, ISNULL(SUM(ISNULL(IL.invoice_bill_fees,0)), 0) AS invoice_bill_fees, ISNULL(SUM(ISNULL(IL.clc_invoiced_fees_remaining,0)), 0) AS clc_invoiced_fees_remaining, ISNULL(SUM(ISNULL(IL.clc_invoiced_fees_fixed,0)), 0) AS clc_invoiced_fees_fixed,CASE WHEN SUM(ISNULL(IL.clc_budget_fees_fixed,0)) > 0 THEN SUM(ISNULL(IL.invoice_bill_percent, 0) * ISNULL(IL.clc_budget_fees_fixed, 0)) / SUM(ISNULL(IL.clc_budget_fees_fixed,0)) ELSE 0 END AS invoice_bill_percent, CASE WHEN SUM(ISNULL(IL.clc_budget_fees_fixed,0)) > 0 THEN SUM(ISNULL(IL.clc_budget_percent, 0) * ISNULL(IL.clc_budget_fees_fixed, 0)) / SUM(ISNULL(IL.clc_budget_fees_fixed,0)) ELSE 0 END AS clc_budget_percent, CASE WHEN SUM(ISNULL(IL.clc_budget_fees_fixed,0)) > 0 THEN SUM(ISNULL(IL.clc_actual_percent, 0) * ISNULL(IL.clc_budget_fees_fixed, 0)) / SUM(ISNULL(IL.clc_budget_fees_fixed,0)) ELSE 0 END AS clc_actual_percent, CASE WHEN SUM(ISNULL(IL.clc_budget_fees_fixed,0)) > 0 THEN SUM(ISNULL(IL.clc_invoiced_fees_fixed,0)) / SUM(ISNULL(IL.clc_budget_fees_fixed,0)) ELSE 0 END AS clc_invoiced_percent from project_phase PP INNER JOIN invoice_lineitems IL ON pp.project_phase_id = IL.project_phase_id WHERE invoice_id = '" & pInvId & "' AND parent_id = '" & pPhaseId & "'"
            With cmdCheck
                .CommandText = ls_sql
                .Connection = HttpContext.Current.Session("cnGlobal")
            End With

            ' ExecuteReader needs cnGlobal to be an open SqlConnection.
            drCheck = cmdCheck.ExecuteReader

            If drCheck.HasRows Then
                drCheck.Read()
                ' The new row gets ol_client_id 1, with node_expanded_for_billing and
                ' flag_show_on_invoice both set to 1.
                ls_sql = "INSERT INTO invoice_lineitems(invoice_lineitem_id, project_id, invoice_id, ol_client_id, project_phase_id, amount, clc_budget_percent, clc_budget_fees_fixed, clc_actual_percent, clc_invoiced_percent, clc_invoiced_fees_fixed, invoice_bill_percent, invoice_bill_fees, clc_invoiced_fees_remaining, node_expanded_for_billing, flag_show_on_invoice) VALUES ('" & Guid.NewGuid.ToString & "', '" & pProject_id & "', '" & pInvId & "', 1, '" & pPhaseId & "', " & "" & drCheck("amount") & "," & drCheck("clc_budget_percent") & ", " & drCheck("clc_budget_fees_fixed") & ", " & drCheck("clc_actual_percent") & ", " & "" & drCheck("clc_invoiced_percent") & "," & drCheck("clc_invoiced_fees_fixed") & ", " & drCheck("invoice_bill_percent") & ", " & drCheck("invoice_bill_fees") & ", " & "" & drCheck("clc_invoiced_fees_remaining") & ", 1, 1)"
                ' The reader is closed before the insert because a SqlConnection cannot run
                ' another command while a reader is open on it, unless multiple active result sets
                ' are enabled.
                drCheck.Close()
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)
                ls_sql = "Select parent_id from project_phase PP WHERE project_phase_id = '" & pPhaseId & "'"
                cmdCheck.CommandText = ls_sql
                ' A NULL parent_id turns into an empty string through DBNull's ToString, which
                ' ends the recursion.
                ls_sql = cmdCheck.ExecuteScalar.ToString()
                If Not ls_sql = "" Then
                    fp_InsertMissingParent(ls_sql, pInvId, pProject_id)
                End If

            End If
        End If


    End Function
    ''' <summary>
    ''' Sums the line-item amounts of the phases three, two and one levels below phaseid, deepest
    ''' first, and hands each total to fp_InsertData to reconcile with the parent. Each query is an
    ''' ungrouped aggregate that returns one row, and its max() columns pick one parent, project,
    ''' invoice and phase id as text from that level.
    ''' </summary>
    Private Shared Function fp_CorrectAmount(ByVal phaseid As String) As Boolean
        Dim dtChild As DataTable
        Dim ls_sql As String = "Select ISNULL(SUM(amount),0)  as amount, max(convert(varchar(100),pp.parent_id)) as parent_id, max(convert(varchar(100),pp.project_id)) as project_id, " & _
                        " max(convert(varchar(100),il.invoice_id)) as invoice_id, max(convert(varchar(100),pp.project_phase_id)) as project_phase_id  from project_phase pp " & _
                        " left join invoice_lineitems il on il.project_phase_id = pp.project_phase_id  where pp.project_phase_id in(" & _
                        " SELECT project_phase_id from project_phase WHERE parent_id IN ( SELECT project_phase_id from project_phase WHERE parent_id IN(SELECT project_phase_id from project_phase WHERE parent_id ='" & phaseid & "') ))  ;"

        dtChild = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), ls_sql)
        If Not dtChild Is Nothing AndAlso dtChild.Rows.Count > 0 Then
            fp_InsertData(dtChild.Rows(0))
        End If

        ls_sql = "Select ISNULL(SUM(amount),0) as amount, max(convert(varchar(100),pp.parent_id)) as parent_id, max(convert(varchar(100),pp.project_id)) as project_id, max(convert(varchar(100),il.invoice_id)) as invoice_id, max(convert(varchar(100),pp.project_phase_id)) as project_phase_id  from project_phase pp " & _
                " left join invoice_lineitems il on il.project_phase_id = pp.project_phase_id  where pp.project_phase_id in( " & _
                " SELECT project_phase_id from project_phase WHERE parent_id IN(SELECT project_phase_id from project_phase WHERE parent_id ='" & phaseid & "')) ;"

        dtChild = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), ls_sql)
        If Not dtChild Is Nothing AndAlso dtChild.Rows.Count > 0 Then
            fp_InsertData(dtChild.Rows(0))
        End If

        ls_sql = "Select ISNULL(SUM(amount),0) as amount, max(convert(varchar(100),pp.parent_id)) as parent_id, max(convert(varchar(100),pp.project_id)) as project_id, " & _
                " max(convert(varchar(100),il.invoice_id)) as invoice_id, max(convert(varchar(100),pp.project_phase_id)) as project_phase_id  from project_phase pp " & _
                " left join invoice_lineitems il on il.project_phase_id = pp.project_phase_id  where pp.project_phase_id in( " & _
                " SELECT project_phase_id from project_phase WHERE parent_id ='" & phaseid & "')  ;"

        dtChild = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), ls_sql)

        If Not dtChild Is Nothing AndAlso dtChild.Rows.Count > 0 Then
            fp_InsertData(dtChild.Rows(0))
        End If

    End Function
    ''' <summary>
    ''' Compares the level total in pRow with the amounts already on the parent phase's line items,
    ''' and books the difference as one new line item. A NULL parent_id joined with an empty string
    ''' gives an empty string, so a level with no phases is skipped.
    ''' </summary>
    Private Shared Sub fp_InsertData(ByVal pRow As DataRow)
        Dim dt As DataTable
        If pRow("parent_id") & "" <> "" Then

            Dim ls_sql As String = "SELECT ISNULL(SUM(amount),0) amount, max(convert(varchar(100),project_phase_id)) AS project_phase_id, max(convert(varchar(100),project_id)) AS " & _
                        " project_id, max(convert(varchar(100),invoice_id)) AS invoice_id FROM invoice_lineitems WHERE project_phase_id = '" & pRow("parent_id") & "';"
            dt = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), ls_sql)

            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then

                ' Example: a level total of 500 against a parent total of 300 books 200 on the
                ' parent. A total of 200 against 300 books 100 on the phase id carried in pRow.
                ' Equal totals book nothing.
                If pRow("amount") > dt.Rows(0)("amount") Then
                    ' An empty project_phase_id means the parent has no line items at all, so the
                    ' row is inserted for pRow's parent_id through the isMissingParent branch.
                    If dt.Rows(0)("project_phase_id") & "" = "" Then
                        fp_Insert_InvLineItem(pRow, Math.Abs(dt.Rows(0)("amount") - pRow("amount")), True)
                    Else
                        fp_Insert_InvLineItem(dt.Rows(0), Math.Abs(pRow("amount") - dt.Rows(0)("amount")))
                    End If

                ElseIf pRow("amount") < dt.Rows(0)("amount") Then
                    fp_Insert_InvLineItem(pRow, Math.Abs(dt.Rows(0)("amount") - pRow("amount")))
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Writes one line item whose amount and clc_invoiced_fees_fixed are both pDiff, with
    ''' ol_client_id 2, flag_show_on_invoice 0 and no invoice_id column given. isMissingParent
    ''' decides whether the row's parent_id or its project_phase_id names the phase.
    ''' </summary>
    Private Shared Sub fp_Insert_InvLineItem(ByVal pRow As DataRow, ByVal pDiff As Decimal, Optional isMissingParent As Boolean = False)
        Dim ls_sql As String = ""
        If isMissingParent = True Then
            ls_sql = "INSERT INTO invoice_lineitems (invoice_lineitem_id,project_id,ol_client_id,project_phase_id,amount,clc_invoiced_fees_fixed, flag_show_on_invoice)VALUES('" & Guid.NewGuid.ToString & "','" & pRow("project_id").ToString & "',2,'" & pRow("parent_id").ToString & "','" & pDiff & "','" & pDiff & "', 0);"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)
        Else
            ls_sql = "INSERT INTO invoice_lineitems (invoice_lineitem_id,project_id,ol_client_id,project_phase_id,amount,clc_invoiced_fees_fixed, flag_show_on_invoice)VALUES('" & Guid.NewGuid.ToString & "','" & pRow("project_id").ToString & "',2,'" & pRow("project_phase_id").ToString & "','" & pDiff & "','" & pDiff & "', 0);"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)
        End If
    End Sub
    ''' <summary>
    ''' Builds display names down the tree. Each direct child of pParentId gets the parent's display
    ''' name, a colon and its own phase_name, so Design and Drawings give Design:Drawings. Errors at
    ''' any level are swallowed.
    ''' </summary>
    Private Shared Function fp_UpdateChildren(ByVal pParentId As String)
        Dim dt As New DataTable
        Try
            ' Captured before the update, so the recursion goes only into children whose display
            ' name was blank beforehand.
            Dim ls_sql As String = "SELECT phase_name, project_phase_id FROM project_phase WHERE ISNULL(clc_display_phasename, '') = '' AND parent_id ='" & pParentId & "'"
            dt = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), ls_sql)

            ' Every direct child is renamed, including those that already had a display name.
            ls_sql = "UPDATE pp1 SET pp1.clc_display_phasename = pp2.clc_display_phasename + ':' + pp1.phase_name FROM project_phase PP1 INNER JOIN project_phase PP2 ON pp1.parent_id=pp2.project_phase_id WHERE pp1.parent_id ='" & pParentId & "'"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)

            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                For Each drRow As DataRow In dt.Rows
                    fp_UpdateChildren(drRow("project_phase_id").ToString())
                Next
            End If

        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Each index is guarded by a name check in sysindexes, so running this again skips indexes
    ''' already present. Each statement is sent through its own gf_ExecuteQuery call.
    ''' </summary>
    Private Shared Sub fp_CreateIndex()
        Dim ls_sql As String = ""

        ls_sql = "IF NOT EXISTS (SELECT name FROM sysindexes WHERE name = 'pk_Project_modifydate')"
        ls_sql = ls_sql & " CREATE INDEX pk_Project_modifydate ON Project(modify_date);"

        ls_sql = "IF NOT EXISTS (SELECT name FROM sysindexes WHERE name = 'pk_Project_modifydate')"
        ls_sql = ls_sql & " CREATE INDEX pk_Project_modifydate ON Project(modify_date);"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)

        ls_sql = "IF NOT EXISTS (SELECT name FROM sysindexes WHERE name = 'pk_Project_createdate')"
        ls_sql = ls_sql & " CREATE INDEX pk_Project_createdate ON Project(create_date);"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)

        ls_sql = "IF NOT EXISTS (SELECT name FROM sysindexes WHERE name = 'pk_timeexpense_createdate')"
        ls_sql = ls_sql & " CREATE INDEX pk_timeexpense_createdate ON time_expense(create_date);"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)

        ls_sql = "IF NOT EXISTS (SELECT name FROM sysindexes WHERE name = 'pk_timeExpense_starttime')"
        ls_sql = ls_sql & " CREATE INDEX pk_timeExpense_starttime ON time_expense(start_time);"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)

        ls_sql = "IF NOT EXISTS (SELECT name FROM sysindexes WHERE name = 'pk_timeExpense_endtime')"
        ls_sql = ls_sql & " CREATE INDEX pk_timeExpense_endtime ON time_expense(end_time);"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)

        ls_sql = "IF NOT EXISTS (SELECT name FROM sysindexes WHERE name = 'pk_timeExpense_approveddate')"
        ls_sql = ls_sql & " CREATE INDEX pk_timeExpense_approveddate ON time_expense(approved_date);"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)

        ls_sql = "IF NOT EXISTS (SELECT name FROM sysindexes WHERE name = 'pk_timeExpense_startdatetime')"
        ls_sql = ls_sql & " CREATE INDEX pk_timeExpense_startdatetime ON time_expense(start_datetime);"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)

        ls_sql = "IF NOT EXISTS (SELECT name FROM sysindexes WHERE name = 'pk_timeExpense_enddatetime')"
        ls_sql = ls_sql & " CREATE INDEX pk_timeExpense_enddatetime ON time_expense(end_datetime);"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)

        ls_sql = "IF NOT EXISTS (SELECT name FROM sysindexes WHERE name = 'pk_timeExpense_slipdate')"
        ls_sql = ls_sql & " CREATE INDEX pk_timeExpense_slipdate ON time_expense(slip_date);"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)

        ls_sql = "IF NOT EXISTS (SELECT name FROM sysindexes WHERE name = 'pk_Invoice_invoice_date')"
        ls_sql = ls_sql & " CREATE INDEX pk_Invoice_invoice_date ON Invoice(invoice_date);"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)

    End Sub
    ''' <summary>
    ''' Takes the id from a scalar query on ol_client, so the table is expected to hold the single
    ''' row whose minor_version ApplySchemaPatches reads.
    ''' </summary>
    Private Shared Sub fp_UpdateAppVersion(ByVal pUpdateBuild As Integer)
        Dim ls_sql As String = String.Empty

        Dim li_clientId As String = String.Empty
        li_clientId = gf_ExecuteQueryScalar("SELECT id FROM ol_client;", HttpContext.Current.Session("cnGlobal"))

        ls_sql = "UPDATE ol_client "
        ls_sql = ls_sql & "SET minor_version = " & pUpdateBuild & ""
        ls_sql = ls_sql & " WHERE id = '" & li_clientId & "';"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)

    End Sub

    ''' <summary>
    ''' Copies every row of sTableName from the Access file Setting\MasterDB.cdb into the table of
    ''' the same name in the SQL database reached by SQLNative's connection string, not through the
    ''' session's cnGlobal. whereClause is appended verbatim after the table name, so it must carry
    ''' its own WHERE keyword.
    ''' </summary>
    Private Shared Sub LoadMasterDBSettings(ByRef sTableName As String, Optional ByVal whereClause As String = "")
        Dim cnMaster As SqlClient.SqlConnection = Nothing
        Dim cmdMaster As SqlClient.SqlCommand = Nothing
        Dim cnAccess As OleDb.OleDbConnection = Nothing
        Dim cb As SqlClient.SqlCommandBuilder = Nothing
        Dim ds As DataSet = Nothing
        Dim da As SqlClient.SqlDataAdapter = Nothing
        Try
            cnMaster = New SqlClient.SqlConnection(New SQLNative().ConnectionString)
            cmdMaster = New SqlClient.SqlCommand
            cmdMaster.Connection = cnMaster
            ' When the session holds AOCommandTimeOut, it sets the timeout on cmdMaster.
            If Not HttpContext.Current.Session("AOCommandTimeOut") Is Nothing Then
                cmdMaster.CommandTimeout = CInt(HttpContext.Current.Session("AOCommandTimeOut"))
            End If
            cnMaster.Open()

            Dim ls_settingDB As String = HttpContext.Current.Server.MapPath(".") & "\Setting\MasterDB.cdb"
            Dim ls_connStringAccess As String = ""
            ' Opening this connection requires the ACE OLEDB 12.0 provider on the server.
            ls_connStringAccess = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & ls_settingDB & ""
            cnAccess = New OleDb.OleDbConnection(ls_connStringAccess)
            cnAccess.Open()

            'Get data from the table in the settings database
            Dim ls_sql As String = ""
            ls_sql = "SELECT * FROM " & sTableName & " " & whereClause & ";"
            Dim dt As DataTable = gf_GetDataTableOLEDB(ls_sql, cnAccess)

            'Insert the rows into the same table in the SQL database
            ls_sql = "SELECT * FROM " & sTableName & " WHERE 1=2;"

            ' WHERE 1=2 returns no rows, so the fill brings only the column schema that
            ' SqlCommandBuilder needs to generate its INSERT. Filling under sTableName is what
            ' makes ds.Tables(sTableName) exist below.
            ds = New DataSet
            da = New SqlClient.SqlDataAdapter(ls_sql, cnMaster)
            cb = New SqlClient.SqlCommandBuilder(da)
            da.Fill(ds, sTableName)

            For k As Integer = 0 To dt.Rows.Count - 1
                ' ItemArray is matched by position, so the Access table must have the same columns
                ' in the same order as the SQL table.
                Dim dataRow As Object() = dt.Rows(k).ItemArray
                ds.Tables(sTableName).Rows.Add(dataRow)
                dataRow = Nothing
            Next
            ' A failure during Update is swallowed, so the caller carries on with whatever rows
            ' were written before the error.
            Try
                da.Update(ds, sTableName)
            Catch ex As Exception

            End Try
        Catch ex As Exception
            ' Errors opening either connection or reading the Access table reach the caller.
            Throw ex
        Finally
            If Not cnAccess Is Nothing Then
                cnAccess.Close()
                cnAccess.Dispose()
            End If
            If Not cmdMaster Is Nothing Then
                cmdMaster.Dispose()
            End If
            If Not cb Is Nothing Then
                cb.Dispose()
            End If
            If Not ds Is Nothing Then
                ds.Dispose()
            End If
            If Not da Is Nothing Then
                da.Dispose()
            End If
            If Not cnMaster Is Nothing Then
                cnMaster.Close()
                cnMaster.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Runs the SPExeCommand script of each non-custom report, split into batches on the word GO.
    ''' GO is a batch separator of SQL Server tools, not a T-SQL statement, so it cannot be sent to
    ''' the server.
    ''' </summary>
    Private Shared Sub ExecuteReportSQLAfterUpdate()
        Dim ls_sql As String = ""
        Try
            'Get Reports which are untouched
            ls_sql = ""
            ls_sql = "SELECT report_id, SPExeCommand  FROM report WHERE SPExeCommand IS NOT NULL AND ISNULL(IsCustom,0) NOT IN (1, 3);"
            Dim aoDT As DataTable = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), ls_sql)

            If Not aoDT Is Nothing AndAlso aoDT.Rows.Count > 0 Then
                For i As Integer = 0 To aoDT.Rows.Count - 1
                    'Execute the Drop and Create Statements in order
                    For Each ls_batch As String In Regex.Split(aoDT.Rows(i)("SPExeCommand").ToString, "\bGO\b")
                        If ls_batch.Trim <> "" Then
                            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_batch)
                        End If
                    Next
                Next
            End If

        Catch ex As Exception
            ' Rethrown so ApplySchemaPatches returns False and build 131 stays unrecorded.
            Throw ex
        End Try
    End Sub

End Class
