Imports System.Web.HttpContext
Imports System.Web
Imports System.Web.HttpServerUtility
Imports System.Web.HttpApplication
Imports System.Web.HttpApplicationState
Imports System.Web.HttpSessionState
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web.Script.Services
Imports System.Collections.Generic
Imports System.Web.Script.Serialization
Imports System.Data
Imports System.Data.SqlClient
Imports System.Text

Partial Public Class AOAjax
    Implements System.Web.IHttpHandler, System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Dispatches on the RateType query value and answers with JSON. MemberRole, projectTaxDetail,
    ''' SlipTaxDetail and ProjectPhase write their own output and return early. The other branches
    ''' fill lds_Json and fall through to the single serialization at the end of the method.
    ''' RateType must be supplied, because the Select Case calls ToUpper on it directly.
    ''' </summary>
    Private Sub lf_getRateTax(ByVal context As HttpContext)
        Dim as_rateType As String = context.Request.QueryString("RateType")
        Dim lds_Json = New billrate()
        Dim serializer As JavaScriptSerializer = New JavaScriptSerializer()
        Dim ls_Ret As String
        ' This check runs before ContentType is set, so a request with no userID, or an empty one,
        ' ends with an empty body and the default content type.
        If String.IsNullOrEmpty(context.Request.QueryString("userID")) Then
            Return
        End If
        ' New Guid throws on a malformed userID, and nothing in this method catches it. Only the
        ' parsed Guid's string form is used in the SQL below.
        Dim ll_userid = New Guid(context.Request.QueryString("userID").ToString())
        context.Response.ContentType = "application/json"
        ' Both the value and every Case label are upper-cased, so "memberrole" and "MEMBERROLE"
        ' reach the same branch. A RateType that matches no Case skips every branch and serializes
        ' an empty billrate.
        Select Case as_rateType.ToUpper
            Case "MemberRole".ToUpper
                ' TOP(1) keeps a single row. It joins the member's role description to its
                ' value-list entry and returns that entry's id as member_role.
                Dim dt As DataTable = TypeHelper.gf_GetDataTable("SELECT top(1) vl_values_id as member_role From project_member pm inner join value_lists_values vlv on pm.member_role=vlv.description   WHERE vl_id=4 and user_id='" & ll_userid.ToString & "'")
                If dt IsNot Nothing Then
                    ' The name is set only when a table came back. A Nothing result is still
                    ' handed to DataTableToJson.
                    dt.TableName = "memberRole"
                End If
                Dim jtableM As Dictionary(Of String, Object) = JSONHelper.DataTableToJson(dt)
                ' Each key/value pair is serialized and written on its own with no separator. With
                ' more than one pair, the body is several JSON texts back to back rather than one
                ' document.
                For Each wrap As KeyValuePair(Of String, Object) In jtableM
                    context.Response.Write(serializer.Serialize(wrap))
                Next
                ' Returning here skips the shared lds_Json serialization at the bottom, so the
                ' response holds only the table output.
                Return
            Case "projectTaxDetail".ToUpper
                Dim ll_project_id As Guid
                ' A missing or empty ProjetID ends the request with no body.
                If context.Request.QueryString("ProjetID") Is Nothing OrElse String.IsNullOrEmpty(context.Request.QueryString("ProjetID")) Then
                    Return
                Else
                    ll_project_id = New Guid(context.Request.QueryString("ProjetID"))
                End If
                Dim dt As DataTable = TypeHelper.gf_GetDataTable("select * from project_bill where project_id='" & ll_project_id.ToString & "'")
                If dt IsNot Nothing Then
                    dt.TableName = "ProjectTaxDetail"
                End If
                Dim jtable As Dictionary(Of String, Object) = JSONHelper.DataTableToJson(dt)
                For Each wrap As KeyValuePair(Of String, Object) In jtable
                    context.Response.Write(serializer.Serialize(wrap))
                Next
                Return
            ' Builds a Time_Expense that carries only a project or job code and a slip type, then
            ' lets TEDetail.ApplyTax fill it in. Any exception on the way replaces it with a fresh
            ' Time_Expense, so the client always receives a serialized object.
            Case "SlipTaxDetail".ToUpper
                Dim lo_Ts As New Time_Expense()
                Try
                    ' ProjetID takes precedence. job_code_id is consulted only when ProjetID is
                    ' absent or empty.
                    If context.Request.QueryString("ProjetID") IsNot Nothing AndAlso Not String.IsNullOrEmpty(context.Request.QueryString("ProjetID")) Then
                        lo_Ts.project_id = New Guid(context.Request.QueryString("ProjetID"))
                    Else
                        If context.Request.QueryString("job_code_id") IsNot Nothing AndAlso Not String.IsNullOrEmpty(context.Request.QueryString("job_code_id")) Then
                            Dim ll_job_code_id As Guid = New Guid(context.Request.QueryString("job_code_id"))
                            Dim dtP As DataTable = TypeHelper.gf_GetDataTable("select top(1) project_id from project_job_code where project_job_code_id='" & ll_job_code_id.ToString & "'")
                            If dtP IsNot Nothing AndAlso dtP.Rows.Count > 0 Then
                                ' The project is looked up from the job code. If the stored value
                                ' does not parse, TryParse leaves project_id as Guid.Empty, and
                                ' job_code_id is set regardless.
                                Guid.TryParse(dtP(0)("project_id").ToString(), lo_Ts.project_id)
                            End If
                            lo_Ts.job_code_id = ll_job_code_id
                        End If
                    End If
                    ' Only the exact lowercase text "true" selects slip type 1. "True", "1" or a
                    ' missing isTime all give 2.
                    If context.Request.QueryString("isTime") = "true" Then
                        lo_Ts.slip_type_id = 1
                    Else
                        lo_Ts.slip_type_id = 2
                    End If

                    TEDetail.ApplyTax(lo_Ts)
                Catch ex As Exception
                    lo_Ts = New Time_Expense()
                End Try
                context.Response.Write(serializer.Serialize(lo_Ts))
                Return
            ' No Return here: the cost rate is serialized by the shared code after End Select.
            Case "UserCost".ToUpper
                lds_Json.costrate = [pref_User_functions].gf_GetCostRate(ll_userid)
                lds_Json.ratetype = "usercostrate"

            Case "Project".ToUpper
                Dim projectID As String, lu_projectID As Guid, dt As DataTable
                projectID = context.Request.QueryString("ProjetID")
                ' New Guid throws when ProjetID is missing or malformed, so this branch needs a
                ' valid project id.
                lu_projectID = New Guid(projectID)
                dt = project_member.gf_GetMemberDetail(ll_userid, lu_projectID)
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    ' Values are read by position: column 0 is the bill rate, 1 the role and 2 the
                    ' role id. Reordering the columns that gf_GetMemberDetail returns would swap
                    ' these fields. With no rows, ratetype stays unset.
                    lds_Json.billRate = dt(0)(0)
                    lds_Json.role = If(dt(0)(1) Is DBNull.Value, "", dt(0)(1))
                    lds_Json.roleid = If(dt(0)(2) Is DBNull.Value, "", dt(0)(2).ToString())
                    lds_Json.ratetype = "member"
                End If
            Case "JobCode".ToUpper
                Dim jobcodeId As Guid = New Guid(context.Request.QueryString("job_code_id"))
                lds_Json.billRate = project_job_code.gf_GetBillRate(jobcodeId)
                lds_Json.ratetype = "jobcode"
            Case "ProjectPhase".ToUpper
                Dim lu_phaseID = New Guid(context.Request.QueryString("phaseid"))
                ' Short.Parse throws on a missing or non-numeric sliptypeid.
                Dim ls_sliptypeid = Short.Parse(context.Request.QueryString("sliptypeid"))
                Dim dt As DataTable = Time_Expense.gf_GetHoursRemaining(lu_phaseID, ls_sliptypeid)
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    For Each wrap As KeyValuePair(Of String, Object) In JSONHelper.DataTableToJson(dt)
                        context.Response.Write(serializer.Serialize(wrap))
                    Next
                Else
                    ' The dictionary holds strings, so the integer 0 is converted to "0". The
                    ' client then receives {"Key":"Remaining","Value":"0"} when the phase has no
                    ' rows.
                    Dim dic = New Dictionary(Of String, String)()
                    dic.Add("Remaining", 0)
                    For Each wrap As KeyValuePair(Of String, String) In dic
                        context.Response.Write(serializer.Serialize(wrap))
                    Next
                End If
                Return
            Case "Accountcode".ToUpper
                Dim accountId As Guid
                ' An account_id that does not parse ends the request with no body.
                If Not Guid.TryParse(context.Request.QueryString("account_id"), accountId) Then
                    Return
                End If
                Dim dt As DataTable = account_code.gf_GetAccountCodeBillRate(accountId)
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    lds_Json.billRate = dt(0)("default_amount")
                    lds_Json.costrate = dt(0)("cost_rate")
                    lds_Json.quantity = dt(0)("default_quantity")
                    ' DBNull and 0 both give False, and any other value gives True. For example,
                    ' emp_reimbursable 1 sets emp_reinb True. mark_up follows the same rule below.
                    If dt(0)("emp_reimbursable") IsNot DBNull.Value AndAlso dt(0)("emp_reimbursable") <> 0 Then
                        lds_Json.emp_reinb = True
                    Else
                        lds_Json.emp_reinb = False
                    End If
                    If dt(0)("mark_up") IsNot DBNull.Value AndAlso dt(0)("mark_up") <> 0 Then
                        lds_Json.mark_up = True
                    Else
                        lds_Json.mark_up = False
                    End If
                    lds_Json.ratetype = "accountcode"
                End If
            Case "PhaseComplete".ToUpper
                Dim projectID As Guid
                If Not Guid.TryParse(context.Request.QueryString("Project_ID"), projectID) Then
                    Return
                End If
                Dim phaseID As Guid
                If Not Guid.TryParse(context.Request.QueryString("phase_ID"), phaseID) Then
                    Return
                End If
                ' TryParse only validates the project id here. The raw query text is passed on,
                ' while the phase is passed as the parsed Guid's string.
                lds_Json.billRate = Time_Expense.gf_GetPhasePercentComplete(context.Request.QueryString("Project_ID"), phaseID.ToString)
                lds_Json.ratetype = "PhaseComplete"

        End Select
        ' Reached only by branches without a Return: UserCost, Project, JobCode, Accountcode,
        ' PhaseComplete or an unmatched RateType.
        ls_Ret = serializer.Serialize(lds_Json)
        context.Response.Write(ls_Ret)
    End Sub


    '****************************************************
    Private Sub ff_GetTaxPref(ByVal context As HttpContext, ByVal pFrom As Short)
        ' Reads the tax settings for source pFrom and uses the first row only.
        Dim dt As New DataTable
        Dim stFT As stPrefTax = Nothing
        Dim serializer As JavaScriptSerializer = New JavaScriptSerializer()
        Dim ls_Ret As String

        Try
            dt = tax.Get_Tax(pFrom, "")
            If dt IsNot Nothing AndAlso dt.Rows.Count <> 0 Then
                stFT.taxLabel1 = dt.Rows(0)("tax_label1")
                stFT.taxLabel2 = dt.Rows(0)("tax_label2")
                ' TaxType picks which rate columns are copied. An unrecognized TaxType still
                ' returns the two labels, with the rates left unset.
                If context.Request.QueryString("TaxType") = "flat_rate" Then
                    stFT.taxRate1 = dt.Rows(0)("flat_rate_percent")
                ElseIf context.Request.QueryString("TaxType") = "two_rates" Then
                    stFT.taxRate1 = dt.Rows(0)("rate1_percent")
                    stFT.taxRate2 = dt.Rows(0)("rate2_percent")
                ElseIf context.Request.QueryString("TaxType") = "slip_specific" Then
                    ' In slip-specific mode a single rate is returned, either the time-slip or the
                    ' expense-slip rate chosen by isTime, and the flag tells the client which mode
                    ' applied.
                    stFT.isSlipSpecific = True
                    If context.Request.QueryString("isTime") = "true" Then
                        stFT.taxRate1 = dt.Rows(0)("time_slip_rate_percent")
                    Else
                        stFT.taxRate1 = dt.Rows(0)("expense_slip_rate_percent")
                    End If
                End If
            End If

            ' With no tax rows, the default stPrefTax is still serialized, so the client always
            ' receives an object on success.
            ls_Ret = serializer.Serialize(stFT)
            context.Response.Write(ls_Ret)
        Catch ex As Exception
            ' Any failure writes a single NUL character instead of JSON.
            context.Response.Write(Chr(0))
        End Try
    End Sub


    Private Sub ff_GetTaxPBill(ByVal context As HttpContext, ByVal pFrom As Short)
        Dim dtPB As New DataTable
        Dim dt As New DataTable
        Dim stPB As stPrefTax = Nothing

        Dim serializer As JavaScriptSerializer = New JavaScriptSerializer()
        Dim ls_Ret As String

        Try
            ' The project comes from Session("pid"), not the query string. A missing or malformed
            ' value makes Guid.Parse throw, which leads to the NUL response below.
            dtPB = project_bill.gf_GetProjectTaxDetail(Guid.Parse(context.Session("pid")))
            If dtPB IsNot Nothing AndAlso dtPB.Rows.Count <> 0 Then
                ' Labels come from the tax table, and the rates come from the project's own bill
                ' settings.
                dt = tax.Get_Tax(tax.TaxFrom.TaxTable, "")
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    stPB.taxLabel1 = dt.Rows(0)("tax_label1")
                    stPB.taxLabel2 = dt.Rows(0)("tax_label2")
                Else
                    ' These are the fallback labels used when the tax table has no rows.
                    stPB.taxLabel1 = "PST"
                    stPB.taxLabel2 = "GST"
                End If
                If context.Request.QueryString("TaxType") = "flat_rate" Then
                    ' Appending "" turns a DBNull rate into an empty string before assignment.
                    stPB.taxRate1 = dtPB.Rows(0)("tax_rate1") & ""
                ElseIf context.Request.QueryString("TaxType") = "two_rates" Then
                    stPB.taxRate1 = dtPB.Rows(0)("tax_rate1")
                    stPB.taxRate2 = dtPB.Rows(0)("tax_rate2")
                ElseIf context.Request.QueryString("TaxType") = "slip_specific" Then
                    ' Unlike ff_GetTaxPref, slip-specific mode here returns both rates: the time
                    ' rate in taxRate1 and the expense rate in taxRate2.
                    stPB.taxRate1 = dtPB.Rows(0)("tax_rate_time")
                    stPB.taxRate2 = dtPB.Rows(0)("tax_rate_exp")
                End If
            End If

            ls_Ret = serializer.Serialize(stPB)
            context.Response.Write(ls_Ret)
        Catch ex As Exception
            context.Response.Write(Chr(0))
        End Try
    End Sub

    ''' <summary>
    ''' Stamps the current time into the sync column for pType on the session user's
    ''' user_sync_options row. It returns True on success. On an exception it logs the error and
    ''' falls off the end, returning Nothing.
    ''' </summary>
    Private Function fp_UpdateLastSyncDate(ByRef pType As String)
        Dim strSQL As String
        Dim sqlUpdate As System.Text.StringBuilder
        Dim oNativeSQL As SQLNative
        Try
            oNativeSQL = New SQLNative()
            sqlUpdate = New System.Text.StringBuilder
            If pType = "Contacts" Then
                oNativeSQL.AddParameter("@last_sync_contacts", SqlDbType.DateTime, DateTime.Now)
                sqlUpdate.Append("last_sync_contacts = @last_sync_contacts")
            ElseIf pType = "Events" Then
                oNativeSQL.AddParameter("@last_sync_events", SqlDbType.DateTime, DateTime.Now)
                sqlUpdate.Append("last_sync_events = @last_sync_events")
            ElseIf pType = "Emails" Then
                oNativeSQL.AddParameter("@last_sync_emails", SqlDbType.DateTime, DateTime.Now)
                sqlUpdate.Append("last_sync_emails = @last_sync_emails")
            End If
            oNativeSQL.AddParameter("@user_id", SqlDbType.UniqueIdentifier, Guid.Parse(HttpContext.Current.Session("gs_user_id")))
            ' user_id is assigned its own value as a second SET item. For Contacts the statement
            ' becomes: Update user_sync_options Set last_sync_contacts = @last_sync_contacts,
            ' user_id = @user_id Where user_id = @user_id.
            sqlUpdate.Append(", user_id = @user_id")
            strSQL = String.Format("Update user_sync_options Set {0} Where user_id = @user_id", sqlUpdate.ToString)
            oNativeSQL.ExecuteSql(strSQL, True)
            Return True
        Catch ex As Exception
            fp_LogSyncError(ex, "fp_UpdateLastSyncDate", "", "", "")
        End Try
    End Function
    '------------------------------------------------------------------------------------
    Private Function fp_PrepDeletedItemsMERFileString(ByRef pType As String, ByRef pContactSyncID As String, ByRef pEventSyncID As String, ByRef pEmailSyncID As String, ByRef pContextSyncApp As String) As String
        Dim dt As DataTable
        Dim strSQL As String
        Dim lb_isEntourageSync As Boolean
        '---
        Try
            ' The comparison is case-insensitive. Every value other than Entourage is treated as
            ' the Apple sync.
            If pContextSyncApp.ToUpper = "ENTOURAGE" Then
                lb_isEntourageSync = True
            End If
            ' %syncid% is a placeholder that is replaced further down by the column name passed
            ' for this item type. The pXSyncID arguments therefore go into the SQL text as column
            ' names.
            strSQL = " SELECT SDI.%syncid% AS SyncID, SDI.item_type AS ItemType,"
            strSQL += "SDI.delete_date AS DeleteDate, SDI.delete_time AS DeleteTime, "
            strSQL += "SDI.PATH AS ItemPath "
            ' Single quotes in the session user id are doubled before it is embedded in the quoted
            ' literal.
            strSQL += "FROM [sync_deleted_items] SDI WHERE user_id = '" & HttpContext.Current.Session("gs_user_id").ToString.Trim().Replace("'", "''") & "' "
            If lb_isEntourageSync Then
                strSQL += "AND [sync_id_entourage] IS NOT NULL "
            Else
                strSQL += "AND [sync_id_apple] IS NOT NULL "
            End If
            If pType = "Events" Then
                strSQL += " AND SDI.item_type = 'Event' "
            ElseIf pType = "Contacts" Then
                strSQL += " AND SDI.item_type = 'Contact' "
            ElseIf pType = "Emails" Then
                strSQL += " AND SDI.item_type = 'Email' "
                ' Deleted emails are only reported when they carry a path.
                strSQL += "AND NOT SDI.PATH IS NULL "
            End If
            strSQL += ";"
            If pType = "Events" Then
                strSQL = strSQL.Replace("%syncid%", pEventSyncID)
            ElseIf pType = "Contacts" Then
                strSQL = strSQL.Replace("%syncid%", pContactSyncID)
            ElseIf pType = "Emails" Then
                strSQL = strSQL.Replace("%syncid%", pEmailSyncID)
            End If
            dt = TypeHelper.gf_GetDataTable(strSQL)
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                For ll_i = 0 To dt.Rows.Count - 1 Step 1
                    ' Column 1 is ItemType and column 4 is ItemPath. For events and contacts the
                    ' path is overwritten with gs_ProductMode in memory only, before the file
                    ' string is built.
                    If (dt(ll_i)(1) & "") = "Email" Then
                    Else
                        '--- event, contact
                        dt(ll_i)(4) = mdlGlobalDeclarations.gs_ProductMode
                    End If
                Next ll_i
            End If
            ' A Nothing table yields an empty string from fp_MakeMERFileString.
            Return fp_MakeMERFileString(dt)
        Catch ex As Exception
            fp_LogSyncError(ex, "fp_PrepDeletedItemsMERFileString", "", "", "")
        End Try
    End Function
    '-------------------------------------
    Private Function fp_Delete_DeletedItems(ByRef pType As String, ByRef pContextSyncApp As String)
        Dim strFile As String = ""
        Dim dt As DataTable
        Dim strSQL As String
        Dim lb_isEntourageSync As Boolean
        '---
        Try
            If pContextSyncApp.ToUpper = "ENTOURAGE" Then
                lb_isEntourageSync = True
            End If
            ' strSQL starts as Nothing, and VB treats it as empty when it is concatenated.
            strSQL += "DELETE FROM sync_deleted_items " & _
            " WHERE user_id = '" & HttpContext.Current.Session("gs_user_id").ToString.Trim().Replace("'", "''") & "' "
            If pType = "Events" Then
                strSQL += " AND item_type = 'Event' "
            ElseIf pType = "Contacts" Then
                strSQL += " AND item_type = 'Contact' "
            ElseIf pType = "Emails" Then
                strSQL += " AND item_type = 'Email' "
            End If
            If lb_isEntourageSync Then
                ' Removes the current app's rows together with rows that have no sync id for any
                ' app.
                strSQL += "AND ([sync_id_entourage] IS NOT NULL OR ([sync_id_entourage] IS NULL AND [sync_id_apple] IS NULL AND [sync_id_outlook] IS NULL)) "
            Else
                strSQL += "AND ([sync_id_apple] IS NOT NULL OR ([sync_id_entourage] IS NULL AND [sync_id_apple] IS NULL AND [sync_id_outlook] IS NULL)) "
            End If
            strSQL += ";"
            dt = TypeHelper.gf_GetDataTable(strSQL)
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strSQL)
            Return True
        Catch ex As Exception
            fp_LogSyncError(ex, "fp_Delete_DeletedItems", "", "", "")
        End Try
    End Function
    '--------------------------------------------------------------------------------------------------------------
    Private Function fp_MakeMERFileString(ByRef pdt As DataTable)
        ' Builds a header of column names joined by commas, then one record per row. Records are
        ' separated by "|^|" and each field is wrapped in double quotes, with DBNull written as
        ' "". For example, columns SyncID,ItemType with rows (a,Event) and (b,Contact) give
        ' SyncID,ItemType|^|"a","Event"|^|"b","Contact".
        Dim strFile As String = ""
        Dim ldc As DataColumn
        Dim lthisrow As Integer

        Try
            If Not pdt Is Nothing Then
                For Each ldc In pdt.Columns
                    strFile += ldc.ColumnName & ","
                Next
                'remove trailing comma from last field
                strFile = strFile.Remove(strFile.LastIndexOf(","))

                ' A table with columns but no rows returns just the header.
                If pdt.Rows.Count > 0 Then
                    'add a record seperator
                    strFile += "|^|"
                    For lthisrow = 0 To pdt.Rows.Count - 1
                        For Each ldc In pdt.Columns
                            strFile += """" & If(pdt.Rows(lthisrow)(ldc.ColumnName) Is DBNull.Value, "", pdt.Rows(lthisrow)(ldc.ColumnName).ToString) & ""","
                        Next
                        'remove trailing comma from last field
                        strFile = strFile.Remove(strFile.LastIndexOf(","))
                        'each of these is a seperate record.
                        strFile += "|^|"
                    Next
                    'don't need the last record seperator.
                    strFile = strFile.Remove(strFile.LastIndexOf("|^|"))
                End If
            End If
            ' On an exception the error is logged and the function returns Nothing instead of a
            ' string.
            Return strFile
        Catch ex As Exception
            fp_LogSyncError(ex, "fp_MakeMERFileString", "", "", "")
        End Try
    End Function

End Class
