Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.VisualBasic
Imports System.Web.HttpServerUtility
Imports System.Math

Partial Public Class Time1
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Fills the weekly time summary labels for the selected employee, or for all employees when
    ''' the dropdown holds the empty GUID. It builds one SQL statement that returns a single
    ''' aggregate row. That row holds week totals plus, for each of the seven day text boxes,
    ''' charge, non-charge, internal, entered, required and remaining hours and an efficiency
    ''' placeholder, counting slips in the seven days that start at ViewState("TEWeek"). Once the
    ''' row arrives, column expressions on the DataTable recompute remaining hours and efficiency,
    ''' and efficiency is set to 0 when required hours are null or zero. Every value is then written
    ''' to a label as HTML text, with zero or null shown as a dash, or as 0.00% for efficiency.
    ''' </summary>
    Private Sub fp_FillWeekSummary()
        ' Any exception while building the query, reading the table or formatting the labels ends
        ' the method with no message, and labels not yet reached keep their earlier text.
        Try
            Dim l_strSQL As String
            ' The id is placed inside quoted SQL literals below, so each apostrophe is doubled to
            ' keep it within the literal. The checks against Guid.Empty use the raw SelectedValue,
            ' not this copy.
            Dim l_EmployeeId As String = ddEmployee.SelectedValue.Replace("'", "''")
            ' Charged hours are billable slips whose charge status is 1 or -1, and non-charged
            ' hours are billable slips with status 0. A slip with any other status, or one that is
            ' not billable, falls into neither total but still counts in Hours_Entered.
            l_strSQL = "SELECT SUM(CASE when (charge_status_id=1 or charge_status_id=-1) and  flag_billable=1 then Hours  ELSE 0.00  END) AS Charge_Hours,"
            l_strSQL = l_strSQL & "SUM(CASE when charge_status_id=0 and  flag_billable=1 THEN Hours ELSE 0.00 END) AS Non_Charge_Hours,"
            ' Internal hours ignore billing and charge status. A slip flagged internal or flag_rfp
            ' that is also billable with status 1 counts in both Charge_Hours and Internal_Hours,
            ' so the three totals need not add up to Hours_Entered.
            l_strSQL = l_strSQL & "SUM(CASE when  (flag_internal = 1 or flag_rfp=1) THEN HOURS ELSE 0.00 END) AS Internal_Hours,SUM(Hours) AS Hours_Entered,"


            ' Weekly required hours add the seven req_hours columns of user_hr. For all employees
            ' the subquery has no filter and sums every user_hr row. For one employee, the second
            ' branch adds the hr alias, the user_id filter and the closing parenthesis. An
            ' aggregate without GROUP BY yields a single row, so TOP 1 does not change the result.
            l_strSQL = l_strSQL & _
                       " ( SELECT top 1 sum(req_hours1) + sum(req_hours2) + sum(req_hours3) + sum(req_hours4) + sum(req_hours5) + sum(req_hours6) + sum(req_hours7) FROM user_hr" & _
                       If(ddEmployee.SelectedValue = System.Guid.Empty.ToString(), ")", "  hr WHERE hr.user_id = '" + l_EmployeeId + "') ")


            ' Hours_Remaining and Slip_Eff are selected as 0.00 so that the returned DataTable
            ' already has these columns. After the row arrives, the method gives them an
            ' expression or assigns a value.
            l_strSQL = l_strSQL & " AS Hours_Required,0.00 AS Hours_Remaining,"
            l_strSQL = l_strSQL & "0.00  AS Slip_Eff ,"

            'to find the value in user_hr based on day of the week for the Sunday
            Dim l_SunDate As Date = AOCulture.gf_ConvertToSystemDate(Sun_Date.Text)
            ' DayOfWeek runs from 0 for Sunday to 6 for Saturday, so adding 1 picks the matching
            ' req_hoursN column. A Sunday date gives req_hours1 and a Wednesday date would give
            ' req_hours4. The suffix comes from the actual date in the text box, not from the row
            ' of the page the box sits in.
            Dim l_SunDay As String = l_SunDate.DayOfWeek + 1
            ' Converting slip_date to text with style 107 and back drops the time of day, so every
            ' slip on that calendar day equals the date literal. The Date is concatenated in its
            ' Visual Basic string form, which follows the current culture, and SQL Server must
            ' read that text back as a date. A day whose date lies outside the TEWeek window
            ' filtered below sums to zero.
            l_strSQL = l_strSQL & "SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107))='" & l_SunDate & "' THEN  CASE when (charge_status_id=1 or charge_status_id=-1) and  flag_billable=1  THEN Hours ELSE 0 END ELSE 0 END ) AS Sun_Charge_Hours,"
            l_strSQL = l_strSQL & "SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107))='" & l_SunDate & "' THEN  CASE when charge_status_id=0 and  flag_billable=1  THEN Hours ELSE 0 END ELSE 0 END) AS Sun_Non_Charge_Hours,"
            l_strSQL = l_strSQL & "SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107))='" & l_SunDate & "' THEN CASE when  (flag_internal = 1 or flag_rfp=1) THEN HOURS ELSE 0 END ELSE 0 END) AS Sun_Internal_Hours,"
            ' The day's entered hours count every slip of that date, whatever its billing or
            ' internal flags, just as Hours_Entered does for the week.
            l_strSQL = l_strSQL & "SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107))='" & l_SunDate & "' THEN Hours ELSE 0 END) AS Sun_Hours_Entered,"
            ' Required hours for a single day sum just that day's req_hours column and use the
            ' same employee filter rule as the weekly subquery.
            l_strSQL = l_strSQL & "(SELECT top 1 sum(req_hours" & l_SunDay & ") FROM user_hr hr" & If(ddEmployee.SelectedValue = System.Guid.Empty.ToString(), "", " WHERE hr.user_id = '" & l_EmployeeId & "'") & ") AS Sun_Hours_Required,"
            ' For Sunday's remaining figure, the required part looks up user_hr by the largest
            ' Time_Expense.user_id among the matched slips, compared as text, rather than by the
            ' dropdown filter. Whatever SQL returns here is replaced once the method sets an
            ' expression on Sun_Hours_Remaining.
            l_strSQL = l_strSQL & "(SELECT top 1 req_hours" & l_SunDay & " FROM user_hr hr WHERE hr.user_id = Max(convert(varchar(100),Time_Expense.user_id))) "
            ' Subtracting the day's entered hours gives the remaining value. A negative result
            ' means more hours were entered than required.
            l_strSQL = l_strSQL & "-SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107)) ='" & l_SunDate & "' THEN Hours ELSE 0 END) AS Sun_Hours_Remaining,"
            ' This is a placeholder that is later filled by an efficiency expression or by 0.
            l_strSQL = l_strSQL & "0.00  AS Sun_Slip_Eff,"


            'to find the value in user_hr based on day of the week for the Monday
            Dim l_MonDate As Date = AOCulture.gf_ConvertToSystemDate(Mon_Date.Text)
            ' The day-number rule is the same as for Sunday: a Monday date has DayOfWeek 1, which
            ' selects req_hours2.
            Dim l_MonDay As String = l_MonDate.DayOfWeek + 1
            ' Monday's charged, non-charged, internal and entered sums repeat the weekly CASE
            ' rules for slips whose date part equals l_MonDate.
            l_strSQL = l_strSQL & "SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107))='" & l_MonDate & "' THEN  CASE when (charge_status_id=1 or charge_status_id=-1) and  flag_billable=1  THEN Hours ELSE 0 END ELSE 0 END ) AS Mon_Charge_Hours,"
            l_strSQL = l_strSQL & "SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107))='" & l_MonDate & "' THEN CASE when charge_status_id=0 and  flag_billable=1 THEN Hours ELSE 0 END ELSE 0 END) AS Mon_Non_Charge_Hours,"
            l_strSQL = l_strSQL & "SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107))='" & l_MonDate & "' THEN CASE when  (flag_internal = 1 or flag_rfp=1) THEN HOURS ELSE 0 END ELSE 0 END) AS Mon_Internal_Hours,"
            l_strSQL = l_strSQL & "SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107))='" & l_MonDate & "' THEN Hours ELSE 0 END) AS Mon_Hours_Entered,"
            ' This subquery returns NULL when no user_hr row matches the filter, and the labels
            ' later show that as a dash.
            l_strSQL = l_strSQL & "(SELECT top 1 sum(req_hours" & l_MonDay & ") FROM user_hr hr" & If(ddEmployee.SelectedValue = System.Guid.Empty.ToString(), "", " WHERE hr.user_id = '" & l_EmployeeId & "'") & ") AS Mon_Hours_Required,"

            ' From Monday on, the remaining figure repeats the filtered required subquery and
            ' subtracts the day's entered hours. For example, 8 required and 9.5 entered gives
            ' -1.5.
            l_strSQL = l_strSQL & "(SELECT top 1 sum(req_hours" & l_MonDay & ") FROM user_hr hr" & If(ddEmployee.SelectedValue = System.Guid.Empty.ToString(), "", " WHERE hr.user_id = '" & l_EmployeeId & "'") & ") "
            l_strSQL = l_strSQL & "-SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107)) ='" & l_MonDate & "' THEN Hours ELSE 0 END) AS Mon_Hours_Remaining,"
            ' This is a placeholder for Monday efficiency, computed after the query returns.
            l_strSQL = l_strSQL & " 0.00    AS Mon_Slip_Eff,"

            'to find the value in user_hr based on day of the week for the Tuesday
            Dim l_TueDate As Date = AOCulture.gf_ConvertToSystemDate(Tue_Date.Text)
            ' A Tuesday date has DayOfWeek 2 and so reads req_hours3.
            Dim l_TueDay As String = l_TueDate.DayOfWeek + 1
            ' Tuesday's sums compare against l_TueDate, so the order of the day text boxes must
            ' match the dates inside the selected week.
            l_strSQL = l_strSQL & "SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107))='" & l_TueDate & "' THEN  CASE when (charge_status_id=1 or charge_status_id=-1) and  flag_billable=1  THEN Hours ELSE 0 END ELSE 0 END ) AS Tue_Charge_Hours,"
            l_strSQL = l_strSQL & "SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107))='" & l_TueDate & "' THEN CASE when charge_status_id=0 and  flag_billable=1 THEN Hours ELSE 0 END ELSE 0 END) AS Tue_Non_Charge_Hours,"
            l_strSQL = l_strSQL & "SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107))='" & l_TueDate & "' THEN CASE when  (flag_internal = 1 or flag_rfp=1) THEN HOURS ELSE 0 END ELSE 0 END) AS Tue_Internal_Hours,"
            l_strSQL = l_strSQL & "SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107))='" & l_TueDate & "' THEN Hours ELSE 0 END) AS Tue_Hours_Entered,"
            l_strSQL = l_strSQL & "(SELECT top 1 sum(req_hours" & l_TueDay & ") FROM user_hr hr" & If(ddEmployee.SelectedValue = System.Guid.Empty.ToString(), "", " WHERE hr.user_id = '" & l_EmployeeId & "'") & ") AS Tue_Hours_Required,"
            ' Tuesday remaining equals required minus entered. For example, 8 required and 6
            ' entered leaves 2.
            l_strSQL = l_strSQL & "(SELECT top 1 sum(req_hours" & l_TueDay & ") FROM user_hr hr" & If(ddEmployee.SelectedValue = System.Guid.Empty.ToString(), "", " WHERE hr.user_id = '" & l_EmployeeId & "'") & ") "
            l_strSQL = l_strSQL & "-SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107)) ='" & l_TueDate & "' THEN Hours ELSE 0 END) AS Tue_Hours_Remaining,"
            l_strSQL = l_strSQL & " 0.00  AS Tue_Slip_Eff,"


            'to find the value in user_hr based on day of the week for the Wednesday
            Dim l_WedDate As Date = AOCulture.gf_ConvertToSystemDate(Wed_Date.Text)
            ' A Wednesday date has DayOfWeek 3 and so reads req_hours4.
            Dim l_WedDay As String = l_WedDate.DayOfWeek + 1
            l_strSQL = l_strSQL & "SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107))='" & l_WedDate & "' THEN  CASE when (charge_status_id=1 or charge_status_id=-1) and  flag_billable=1  THEN Hours ELSE 0 END ELSE 0 END ) AS Wed_Charge_Hours,"
            l_strSQL = l_strSQL & "SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107))='" & l_WedDate & "' THEN CASE when charge_status_id=0 and  flag_billable=1 THEN Hours ELSE 0 END ELSE 0 END) AS Wed_Non_Charge_Hours,"
            l_strSQL = l_strSQL & "SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107))='" & l_WedDate & "' THEN CASE when  (flag_internal = 1 or flag_rfp=1) THEN HOURS ELSE 0 END ELSE 0 END) AS Wed_Internal_Hours,"
            l_strSQL = l_strSQL & "SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107))='" & l_WedDate & "' THEN Hours ELSE 0 END) AS Wed_Hours_Entered,"
            ' When an employee is chosen, the doubled-apostrophe id from the start of the method
            ' is the value compared with hr.user_id.
            l_strSQL = l_strSQL & "(SELECT top 1 sum(req_hours" & l_WedDay & ") FROM user_hr hr" & If(ddEmployee.SelectedValue = System.Guid.Empty.ToString(), "", " WHERE hr.user_id = '" & l_EmployeeId & "'") & ") AS Wed_Hours_Required,"
            l_strSQL = l_strSQL & "(SELECT top 1 sum(req_hours" & l_WedDay & ") FROM user_hr hr" & If(ddEmployee.SelectedValue = System.Guid.Empty.ToString(), "", " WHERE hr.user_id = '" & l_EmployeeId & "'") & ") "
            l_strSQL = l_strSQL & "-SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107)) ='" & l_WedDate & "' THEN Hours ELSE 0 END) AS Wed_Hours_Remaining,"
            l_strSQL = l_strSQL & " 0.00  AS Wed_Slip_Eff,"

            'to find the value in user_hr based on day of the week for the Thursday
            Dim l_ThuDate As Date = AOCulture.gf_ConvertToSystemDate(Thu_Date.Text)
            ' A Thursday date has DayOfWeek 4 and so reads req_hours5.
            Dim l_ThuDay As String = l_ThuDate.DayOfWeek + 1
            l_strSQL = l_strSQL & "SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107))='" & l_ThuDate & "' THEN CASE when (charge_status_id=1 or charge_status_id=-1) and  flag_billable=1  THEN Hours ELSE 0 END ELSE 0 END ) AS Thu_Charge_Hours,"
            l_strSQL = l_strSQL & "SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107))='" & l_ThuDate & "' THEN CASE when charge_status_id=0 and  flag_billable=1 THEN Hours ELSE 0 END ELSE 0 END) AS Thu_Non_Charge_Hours,"
            l_strSQL = l_strSQL & "SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107))='" & l_ThuDate & "' THEN CASE when  (flag_internal = 1 or flag_rfp=1) THEN HOURS ELSE 0 END ELSE 0 END) AS Thu_Internal_Hours,"
            l_strSQL = l_strSQL & "SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107))='" & l_ThuDate & "' THEN Hours ELSE 0 END) AS Thu_Hours_Entered,"
            l_strSQL = l_strSQL & "(SELECT top 1 sum(req_hours" & l_ThuDay & ") FROM user_hr hr" & If(ddEmployee.SelectedValue = System.Guid.Empty.ToString(), "", " WHERE hr.user_id = '" & l_EmployeeId & "'") & ") AS Thu_Hours_Required,"
            ' Thursday remaining uses the same filtered subquery as Thursday required, so the two
            ' columns agree on which user_hr rows they sum.
            l_strSQL = l_strSQL & "(SELECT top 1 sum(req_hours" & l_ThuDay & ") FROM user_hr hr" & If(ddEmployee.SelectedValue = System.Guid.Empty.ToString(), "", " WHERE hr.user_id = '" & l_EmployeeId & "'") & ") "
            l_strSQL = l_strSQL & "-SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107)) ='" & l_ThuDate & "' THEN Hours ELSE 0 END) AS Thu_Hours_Remaining,"
            l_strSQL = l_strSQL & " 0.00  AS Thu_Slip_Eff,"


            'to find the value in user_hr based on day of the week for the Friday
            Dim l_FriDate As Date = AOCulture.gf_ConvertToSystemDate(Fri_Date.Text)
            ' A Friday date has DayOfWeek 5 and so reads req_hours6.
            Dim l_FriDay As String = l_FriDate.DayOfWeek + 1
            l_strSQL = l_strSQL & "SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107))='" & l_FriDate & "' THEN CASE when (charge_status_id=1 or charge_status_id=-1) and  flag_billable=1  THEN Hours ELSE 0 END ELSE 0 END ) AS Fri_Charge_Hours,"
            l_strSQL = l_strSQL & "SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107))='" & l_FriDate & "' THEN CASE when charge_status_id=0 and  flag_billable=1 THEN Hours ELSE 0 END ELSE 0 END) AS Fri_Non_Charge_Hours,"
            l_strSQL = l_strSQL & "SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107))='" & l_FriDate & "' THEN CASE when  (flag_internal = 1 or flag_rfp=1) THEN HOURS ELSE 0 END ELSE 0 END) AS Fri_Internal_Hours,"
            l_strSQL = l_strSQL & "SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107))='" & l_FriDate & "' THEN Hours ELSE 0 END) AS Fri_Hours_Entered,"
            l_strSQL = l_strSQL & "(SELECT top 1 sum(req_hours" & l_FriDay & ") FROM user_hr hr" & If(ddEmployee.SelectedValue = System.Guid.Empty.ToString(), "", " WHERE hr.user_id = '" & l_EmployeeId & "'") & ") AS Fri_Hours_Required,"
            ' Friday remaining, like the other weekdays, is later replaced by the column
            ' expression set on Fri_Hours_Remaining.
            l_strSQL = l_strSQL & "(SELECT top 1 sum(req_hours" & l_FriDay & ") FROM user_hr hr" & If(ddEmployee.SelectedValue = System.Guid.Empty.ToString(), "", " WHERE hr.user_id = '" & l_EmployeeId & "'") & ") "
            l_strSQL = l_strSQL & "-SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107)) ='" & l_FriDate & "' THEN Hours ELSE 0 END) AS Fri_Hours_Remaining,"
            l_strSQL = l_strSQL & "  0.00  AS Fri_Slip_Eff,"

            'to find the value in user_hr based on day of the week for the Satuarday
            Dim l_SatDate As Date = AOCulture.gf_ConvertToSystemDate(Sat_Date.Text)
            ' A Saturday date has DayOfWeek 6 and so reads req_hours7, the highest suffix.
            ' DayOfWeek plus 1 always falls between 1 and 7.
            Dim l_SatDay As String = l_SatDate.DayOfWeek + 1
            l_strSQL = l_strSQL & "SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107))='" & l_SatDate & "' THEN CASE when (charge_status_id=1 or charge_status_id=-1) and  flag_billable=1  THEN Hours ELSE 0 END ELSE 0 END  ) AS Sat_Charge_Hours,"
            l_strSQL = l_strSQL & "SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107))='" & l_SatDate & "' THEN CASE when charge_status_id=0 and  flag_billable=1 THEN Hours ELSE 0 END ELSE 0 END) AS Sat_Non_Charge_Hours,"
            l_strSQL = l_strSQL & "SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107))='" & l_SatDate & "' THEN CASE when  (flag_internal = 1 or flag_rfp=1) THEN HOURS ELSE 0 END ELSE 0 END) AS Sat_Internal_Hours,"
            l_strSQL = l_strSQL & "SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107))='" & l_SatDate & "' THEN Hours ELSE 0 END) AS Sat_Hours_Entered,"
            l_strSQL = l_strSQL & "(SELECT top 1 sum(req_hours" & l_SatDay & ") FROM user_hr hr" & If(ddEmployee.SelectedValue = System.Guid.Empty.ToString(), "", " WHERE hr.user_id = '" & l_EmployeeId & "'") & ") AS Sat_Hours_Required,"
            l_strSQL = l_strSQL & "(SELECT top 1 sum(req_hours" & l_SatDay & ") FROM user_hr hr" & If(ddEmployee.SelectedValue = System.Guid.Empty.ToString(), "", " WHERE hr.user_id = '" & l_EmployeeId & "'") & ") "
            l_strSQL = l_strSQL & "-SUM(CASE WHEN Convert(DateTime, Convert(varchar(50), slip_date, 107)) ='" & l_SatDate & "' THEN Hours ELSE 0 END) AS Sat_Hours_Remaining,"
            ' This last select column has no trailing comma because FROM comes next, so a column
            ' added after it needs a comma here.
            l_strSQL = l_strSQL & "0.00  AS Sat_Slip_Eff  "

            ' The inner join keeps only slips whose Project_ID matches a Project row. No Project
            ' column is selected, so the join acts only as a filter.
            l_strSQL = l_strSQL & "FROM Time_Expense INNER JOIN Project ON Project.Project_ID = Time_Expense.Project_ID WHERE "
            ' For one employee the WHERE clause starts with the user filter followed by AND. For
            ' all employees this adds an empty string, so the date range becomes the first
            ' condition.
            l_strSQL = l_strSQL & If(ddEmployee.SelectedValue = System.Guid.Empty.ToString(), "", " Time_Expense.user_id='" & l_EmployeeId & "' AND ")
            ' The window is half-open, running from the week start in ViewState("TEWeek") up to
            ' but not including seven days later, so a start day W covers W through W+6.
            ' Slip_Type_Id=1 restricts the rows further, so slips of other types reach no total.
            l_strSQL += " Convert(DateTime, Convert(varchar(50), slip_date, 107)) >= '" & (ViewState("TEWeek")) & "' AND Convert(DateTime, Convert(varchar(50), slip_date, 107)) < '" & DateAdd("d", 7, ViewState("TEWeek")) & "'" _
                    & " and Slip_Type_Id=1"

            ' The query runs on the SqlConnection kept in Session("cnGlobal"). When the helper
            ' returns Nothing, every label keeps its earlier text.
            Dim l_dataTable As DataTable = mdlData.gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), l_strSQL)
            If Not (l_dataTable Is Nothing) Then
                ' An aggregate SELECT without GROUP BY returns exactly one row even when no slip
                ' matched, with its SUMs then NULL, so Rows(0) is read throughout. Giving
                ' Hours_Remaining an expression makes it a computed column whose value replaces
                ' the 0.00 that SQL returned.
                l_dataTable.Columns("Hours_Remaining").Expression = "Hours_Required-Hours_Entered"
                ' Efficiency divides by required hours, so the expression is set only when that
                ' value is present and non-zero. Otherwise 0 is written to the row, and the label
                ' later shows it as 0.00%.
                If Not (l_dataTable.Rows(0)("Hours_Required") Is DBNull.Value) AndAlso (l_dataTable.Rows(0)("Hours_Required") <> 0) Then
                    ' For example, 30 charged hours against 40 required gives 30/40*100 = 75.
                    l_dataTable.Columns("Slip_Eff").Expression = "(Charge_Hours/Hours_Required*100)"
                Else
                    ' A direct assignment works here because this branch leaves the column without
                    ' an expression.
                    l_dataTable.Rows(0)("Slip_Eff") = 0
                End If


                ' Sunday remaining becomes Sun_Hours_Required minus Sun_Hours_Entered, which
                ' discards the value SQL built from the largest user_id.
                l_dataTable.Columns("Sun_Hours_Remaining").Expression = "Sun_Hours_Required-Sun_Hours_Entered"
                ' DataTable column lookup falls back to a case-insensitive match, so
                ' "sun_Hours_Required" reads the same column as "Sun_Hours_Required". AndAlso
                ' skips the comparison when the value is DBNull, which a late-bound <> against 0
                ' cannot compare.
                If Not (l_dataTable.Rows(0)("Sun_Hours_Required") Is DBNull.Value) AndAlso (l_dataTable.Rows(0)("sun_Hours_Required") <> 0) Then
                    ' For example, 6 charged hours against 8 required for Sunday gives 75.
                    l_dataTable.Columns("Sun_Slip_Eff").Expression = "(Sun_Charge_Hours/sun_Hours_Required*100)"
                Else
                    ' A Sunday with no required hours therefore reads 0 efficiency instead of
                    ' dividing by zero.
                    l_dataTable.Rows(0)("Sun_Slip_Eff") = 0
                End If

                ' Monday repeats the weekly pattern: remaining hours as an expression, then
                ' efficiency as an expression or 0.
                l_dataTable.Columns("Mon_Hours_Remaining").Expression = "Mon_Hours_Required-Mon_Hours_Entered"
                ' The DBNull test must stay ahead of the <> comparison for the same reason as on
                ' Sunday.
                If Not (l_dataTable.Rows(0)("Mon_Hours_Required") Is DBNull.Value) AndAlso (l_dataTable.Rows(0)("Mon_Hours_Required") <> 0) Then
                    l_dataTable.Columns("Mon_Slip_Eff").Expression = "(Mon_Charge_Hours/Mon_Hours_Required*100)"
                Else
                    l_dataTable.Rows(0)("Mon_Slip_Eff") = 0
                End If

                ' Tuesday follows the same two steps, and both its expressions refer only to Tue_
                ' columns of the same row.
                l_dataTable.Columns("Tue_Hours_Remaining").Expression = "Tue_Hours_Required-Tue_Hours_Entered"
                If Not (l_dataTable.Rows(0)("Tue_Hours_Required") Is DBNull.Value) AndAlso (l_dataTable.Rows(0)("Tue_Hours_Required") <> 0) Then
                    ' For example, 4 charged hours against 8 required gives 50.
                    l_dataTable.Columns("Tue_Slip_Eff").Expression = "(Tue_Charge_Hours/Tue_Hours_Required*100)"
                Else
                    l_dataTable.Rows(0)("Tue_Slip_Eff") = 0
                End If

                ' Wednesday remaining and efficiency are computed the same way from the Wed_
                ' columns.
                l_dataTable.Columns("Wed_Hours_Remaining").Expression = "Wed_Hours_Required-Wed_Hours_Entered"
                If Not (l_dataTable.Rows(0)("Wed_Hours_Required") Is DBNull.Value) AndAlso (l_dataTable.Rows(0)("Wed_Hours_Required") <> 0) Then
                    l_dataTable.Columns("Wed_Slip_Eff").Expression = "(Wed_Charge_Hours/Wed_Hours_Required*100)"
                Else
                    l_dataTable.Rows(0)("Wed_Slip_Eff") = 0
                End If

                ' Thursday remaining and efficiency are computed the same way from the Thu_
                ' columns.
                l_dataTable.Columns("Thu_Hours_Remaining").Expression = "Thu_Hours_Required-Thu_Hours_Entered"
                If Not (l_dataTable.Rows(0)("Thu_Hours_Required") Is DBNull.Value) AndAlso (l_dataTable.Rows(0)("Thu_Hours_Required") <> 0) Then
                    l_dataTable.Columns("Thu_Slip_Eff").Expression = "(Thu_Charge_Hours/Thu_Hours_Required*100)"
                Else
                    l_dataTable.Rows(0)("Thu_Slip_Eff") = 0
                End If

                ' Friday remaining and efficiency are computed the same way from the Fri_ columns.
                l_dataTable.Columns("Fri_Hours_Remaining").Expression = "Fri_Hours_Required-Fri_Hours_Entered"
                If Not (l_dataTable.Rows(0)("Fri_Hours_Required") Is DBNull.Value) AndAlso (l_dataTable.Rows(0)("Fri_Hours_Required") <> 0) Then
                    l_dataTable.Columns("Fri_Slip_Eff").Expression = "(Fri_Charge_Hours/Fri_Hours_Required*100)"
                Else
                    l_dataTable.Rows(0)("Fri_Slip_Eff") = 0
                End If

                ' Saturday follows the same pattern. When no hours are required on Saturday, its
                ' efficiency becomes 0.
                l_dataTable.Columns("Sat_Hours_Remaining").Expression = "Sat_Hours_Required-Sat_Hours_Entered"
                If Not (l_dataTable.Rows(0)("Sat_Hours_Required") Is DBNull.Value) AndAlso (l_dataTable.Rows(0)("Sat_Hours_Required") <> 0) Then
                    l_dataTable.Columns("Sat_Slip_Eff").Expression = "(Sat_Charge_Hours/Sat_Hours_Required*100)"
                Else
                    l_dataTable.Rows(0)("Sat_Slip_Eff") = 0
                End If

                ' A non-zero value is shown bold and black in the 0.## format, which keeps at most
                ' two decimals and drops trailing zeros, so 7.5 shows as 7.5, 8.00 as 8 and 7.456
                ' as 7.46. Null or zero shows a dash.
                lbl_ChgTotal.Text = If(Not (l_dataTable.Rows(0)("Charge_Hours") Is DBNull.Value), IIf(l_dataTable.Rows(0)("Charge_Hours") <> 0, "<a href'><b><Font Color='Black'>" & String.Format("{0:0.##}", l_dataTable.Rows(0)("Charge_Hours")) & "</Font></b></a>", "-"), "-")
                lbl_NonChgTotal.Text = If(Not (l_dataTable.Rows(0)("Non_Charge_Hours") Is DBNull.Value), IIf(l_dataTable.Rows(0)("Non_Charge_Hours") <> 0, "<a href'><b><Font Color='Black'>" & String.Format("{0:0.##}", l_dataTable.Rows(0)("Non_Charge_Hours")) & "</Font></b></a>", "-"), "-")
                lbl_IntTotal.Text = If(Not (l_dataTable.Rows(0)("Internal_Hours") Is DBNull.Value), IIf(l_dataTable.Rows(0)("Internal_Hours") <> 0, "<a href'><b><Font Color='Black'>" & String.Format("{0:0.##}", l_dataTable.Rows(0)("Internal_Hours")) & "</Font></b></a>", "-"), "-")
                Hrs_Entered_Total.Text = If(Not (l_dataTable.Rows(0)("Hours_Entered") Is DBNull.Value), IIf((l_dataTable.Rows(0)("Hours_Entered") <> 0), "<a href'><b><Font Color='Black'>" & String.Format("{0:0.##}", l_dataTable.Rows(0)("Hours_Entered")) & "</Font></b></a>", "-"), "-")
                ' The required-hours labels for the week and for Monday through Saturday leave out
                ' the bold tag, while Sunday's keeps it.
                Hrs_Req_Total.Text = If(Not (l_dataTable.Rows(0)("Hours_Required") Is DBNull.Value), IIf((l_dataTable.Rows(0)("Hours_Required") <> 0), "<a href'><Font Color='Black'>" & String.Format("{0:0.##}", l_dataTable.Rows(0)("Hours_Required")) & "</Font></a>", "-"), "-")
                ' Positive remaining hours show in brown. Negative ones show in green inside
                ' parentheses with the minus sign removed, so -2.5 appears as (2.5). Exactly zero
                ' shows a dash.
                Hrs_Rem_Total.Text = If(Not (l_dataTable.Rows(0)("Hours_Remaining") Is DBNull.Value), IIf((l_dataTable.Rows(0)("Hours_Remaining") <> 0), IIf((l_dataTable.Rows(0)("Hours_Remaining") > 0), "<a href'><b><Font Color='Brown'>" & String.Format("{0:0.##}", l_dataTable.Rows(0)("Hours_Remaining")) & "</Font></b></a>", ("<a href'><b><Font Color='Green'>(" & (String.Format("{0:0.##}", l_dataTable.Rows(0)("Hours_Remaining"))).ToString().Replace("-", "") & ")</Font></b></a>")), "-"), "-")
                ' Efficiency gets a percent sign, and null or zero shows the literal 0.00%, so a
                ' week with no required hours reads 0.00% rather than a dash.
                Slip_Eff_Total.Text = If(Not (l_dataTable.Rows(0)("Slip_Eff") Is DBNull.Value), IIf((l_dataTable.Rows(0)("Slip_Eff") <> 0), "<a href'><b><Font Color='Black'>" & String.Format("{0:0.##}", l_dataTable.Rows(0)("Slip_Eff")) & "%</Font></b></a>", "0.00%"), "0.00%")

                ' The Sunday labels apply the same display rules to the Sun_ columns.
                lbl_ChgTotal_SUN.Text = If(Not (l_dataTable.Rows(0)("Sun_Charge_Hours") Is DBNull.Value), IIf(l_dataTable.Rows(0)("Sun_Charge_Hours") <> 0, "<a href'><b><Font Color='Black'>" & String.Format("{0:0.##}", l_dataTable.Rows(0)("Sun_Charge_Hours")) & "</Font></b></a>", "-"), "-")
                lbl_NonChgTotal_SUN.Text = If(Not (l_dataTable.Rows(0)("Sun_Non_Charge_Hours") Is DBNull.Value), IIf(l_dataTable.Rows(0)("Sun_Non_Charge_Hours") <> 0, "<a href'><b><Font Color='Black'>" & String.Format("{0:0.##}", l_dataTable.Rows(0)("Sun_Non_Charge_Hours")) & "</Font></b></a>", "-"), "-")
                lbl_IntTotal_SUN.Text = If(Not (l_dataTable.Rows(0)("Sun_Internal_Hours") Is DBNull.Value), IIf(l_dataTable.Rows(0)("Sun_Internal_Hours") <> 0, "<a href'><b><Font Color='Black'>" & String.Format("{0:0.##}", l_dataTable.Rows(0)("Sun_Internal_Hours")) & "</Font></b></a>", "-"), "-")
                Hrs_Entered_SUN.Text = If(Not (l_dataTable.Rows(0)("Sun_Hours_Entered") Is DBNull.Value), IIf((l_dataTable.Rows(0)("Sun_Hours_Entered") <> 0), "<a href'><b><Font Color='Black'>" & String.Format("{0:0.##}", l_dataTable.Rows(0)("Sun_Hours_Entered")) & "</Font></b></a>", "-"), "-")
                ' Sunday required hours are the one day shown bold.
                Hrs_Req_SUN.Text = If(Not (l_dataTable.Rows(0)("Sun_Hours_Required") Is DBNull.Value), IIf((l_dataTable.Rows(0)("Sun_Hours_Required") <> 0), "<a href'><b><Font Color='Black'>" & String.Format("{0:0.##}", l_dataTable.Rows(0)("Sun_Hours_Required")) & "</Font></b></a>", "-"), "-")
                ' Sunday remaining uses the brown, green and parentheses rules, for example -1.25
                ' shows as (1.25).
                Hrs_Rem_SUN.Text = If(Not (l_dataTable.Rows(0)("Sun_Hours_Remaining") Is DBNull.Value), IIf((l_dataTable.Rows(0)("Sun_Hours_Remaining") <> 0), IIf((l_dataTable.Rows(0)("Sun_Hours_Remaining") > 0), "<a href'><b><Font Color='Brown'>" & String.Format("{0:0.##}", l_dataTable.Rows(0)("Sun_Hours_Remaining")) & "</Font></b></a>", ("<a href'><b><Font Color='Green'>(" & (String.Format("{0:0.##}", l_dataTable.Rows(0)("Sun_Hours_Remaining"))).ToString().Replace("-", "") & ")</Font></b></a>")), "-"), "-")
                ' Sunday efficiency reads 0.00% whenever the Sunday required hours were null or
                ' zero.
                Slip_Eff_SUN.Text = If(Not (l_dataTable.Rows(0)("Sun_Slip_Eff") Is DBNull.Value), IIf((l_dataTable.Rows(0)("Sun_Slip_Eff") <> 0), "<a href'><b><Font Color='Black'>" & String.Format("{0:0.##}", l_dataTable.Rows(0)("Sun_Slip_Eff")) & "%</Font></b></a>", "0.00%"), "0.00%")

                ' The Monday labels read the Mon_ columns with the same dash and formatting rules.
                lbl_ChgTotal_MON.Text = If(Not (l_dataTable.Rows(0)("Mon_Charge_Hours") Is DBNull.Value), IIf(l_dataTable.Rows(0)("Mon_Charge_Hours") <> 0, "<a href'><b><Font Color='Black'>" & String.Format("{0:0.##}", l_dataTable.Rows(0)("Mon_Charge_Hours")) & "</Font></b></a>", "-"), "-")
                lbl_NonChgTotal_MON.Text = If(Not (l_dataTable.Rows(0)("Mon_Non_Charge_Hours") Is DBNull.Value), IIf(l_dataTable.Rows(0)("Mon_Non_Charge_Hours") <> 0, "<a href'><b><Font Color='Black'>" & String.Format("{0:0.##}", l_dataTable.Rows(0)("Mon_Non_Charge_Hours")) & "</Font></b></a>", "-"), "-")
                lbl_IntTotal_MON.Text = If(Not (l_dataTable.Rows(0)("Mon_Internal_Hours") Is DBNull.Value), IIf(l_dataTable.Rows(0)("Mon_Internal_Hours") <> 0, "<a href'><b><Font Color='Black'>" & String.Format("{0:0.##}", l_dataTable.Rows(0)("Mon_Internal_Hours")) & "</Font></b></a>", "-"), "-")
                Hrs_Entered_MON.Text = If(Not (l_dataTable.Rows(0)("Mon_Hours_Entered") Is DBNull.Value), IIf((l_dataTable.Rows(0)("Mon_Hours_Entered") <> 0), "<a href'><b><Font Color='Black'>" & String.Format("{0:0.##}", l_dataTable.Rows(0)("Mon_Hours_Entered")) & "</Font></b></a>", "-"), "-")
                ' Monday required hours are shown without bold.
                Hrs_Req_MON.Text = If(Not (l_dataTable.Rows(0)("Mon_Hours_Required") Is DBNull.Value), IIf((l_dataTable.Rows(0)("Mon_Hours_Required") <> 0), "<a href'><Font Color='Black'>" & String.Format("{0:0.##}", l_dataTable.Rows(0)("Mon_Hours_Required")) & "</Font></a>", "-"), "-")
                ' For Monday remaining, for example, 1.5 shows in brown and -0.5 shows in green as
                ' (0.5).
                Hrs_Rem_MON.Text = If(Not (l_dataTable.Rows(0)("Mon_Hours_Remaining") Is DBNull.Value), IIf((l_dataTable.Rows(0)("Mon_Hours_Remaining") <> 0), IIf((l_dataTable.Rows(0)("Mon_Hours_Remaining") > 0), "<a href'><b><Font Color='Brown'>" & String.Format("{0:0.##}", l_dataTable.Rows(0)("Mon_Hours_Remaining")) & "</Font></b></a>", ("<a href'><b><Font Color='Green'>(" & (String.Format("{0:0.##}", l_dataTable.Rows(0)("Mon_Hours_Remaining"))).ToString().Replace("-", "") & ")</Font></b></a>")), "-"), "-")
                Slip_Eff_MON.Text = If(Not (l_dataTable.Rows(0)("Mon_Slip_Eff") Is DBNull.Value), IIf((l_dataTable.Rows(0)("Mon_Slip_Eff") <> 0), "<a href'><b><Font Color='Black'>" & String.Format("{0:0.##}", l_dataTable.Rows(0)("Mon_Slip_Eff")) & "%</Font></b></a>", "0.00%"), "0.00%")

                ' The Tuesday labels read the Tue_ columns with the same rules.
                lbl_ChgTotal_TUE.Text = If(Not (l_dataTable.Rows(0)("Tue_Charge_Hours") Is DBNull.Value), IIf(l_dataTable.Rows(0)("Tue_Charge_Hours") <> 0, "<a href'><b><Font Color='Black'>" & String.Format("{0:0.##}", l_dataTable.Rows(0)("Tue_Charge_Hours")) & "</Font></b></a>", "-"), "-")
                lbl_NonChgTotal_TUE.Text = If(Not (l_dataTable.Rows(0)("Tue_Non_Charge_Hours") Is DBNull.Value), IIf(l_dataTable.Rows(0)("Tue_Non_Charge_Hours") <> 0, "<a href'><b><Font Color='Black'>" & String.Format("{0:0.##}", l_dataTable.Rows(0)("Tue_Non_Charge_Hours")) & "</Font></b></a>", "-"), "-")
                lbl_IntTotal_TUE.Text = If(Not (l_dataTable.Rows(0)("Tue_Internal_Hours") Is DBNull.Value), IIf(l_dataTable.Rows(0)("Tue_Internal_Hours") <> 0, "<a href'><b><Font Color='Black'>" & String.Format("{0:0.##}", l_dataTable.Rows(0)("Tue_Internal_Hours")) & "</Font></b></a>", "-"), "-")
                Hrs_Entered_TUE.Text = If(Not (l_dataTable.Rows(0)("Tue_Hours_Entered") Is DBNull.Value), IIf((l_dataTable.Rows(0)("Tue_Hours_Entered") <> 0), "<a href'><b><Font Color='Black'>" & String.Format("{0:0.##}", l_dataTable.Rows(0)("Tue_Hours_Entered")) & "</Font></b></a>", "-"), "-")
                Hrs_Req_TUE.Text = If(Not (l_dataTable.Rows(0)("Tue_Hours_Required") Is DBNull.Value), IIf((l_dataTable.Rows(0)("Tue_Hours_Required") <> 0), "<a href'><Font Color='Black'>" & String.Format("{0:0.##}", l_dataTable.Rows(0)("Tue_Hours_Required")) & "</Font></a>", "-"), "-")
                ' A value of 0 after rounding still counts as non-zero here, because the test
                ' compares the raw value, so 0.001 shows in brown as 0.
                Hrs_Rem_TUE.Text = If(Not (l_dataTable.Rows(0)("Tue_Hours_Remaining") Is DBNull.Value), IIf((l_dataTable.Rows(0)("Tue_Hours_Remaining") <> 0), IIf((l_dataTable.Rows(0)("Tue_Hours_Remaining") > 0), "<a href'><b><Font Color='Brown'>" & String.Format("{0:0.##}", l_dataTable.Rows(0)("Tue_Hours_Remaining")) & "</Font></b></a>", ("<a href'><b><Font Color='Green'>(" & (String.Format("{0:0.##}", l_dataTable.Rows(0)("Tue_Hours_Remaining"))).ToString().Replace("-", "") & ")</Font></b></a>")), "-"), "-")
                Slip_Eff_TUE.Text = If(Not (l_dataTable.Rows(0)("Tue_Slip_Eff") Is DBNull.Value), IIf((l_dataTable.Rows(0)("Tue_Slip_Eff") <> 0), "<a href'><b><Font Color='Black'>" & String.Format("{0:0.##}", l_dataTable.Rows(0)("Tue_Slip_Eff")) & "%</Font></b></a>", "0.00%"), "0.00%")

                ' The Wednesday labels read the Wed_ columns with the same rules.
                lbl_ChgTotal_WED.Text = If(Not (l_dataTable.Rows(0)("Wed_Charge_Hours") Is DBNull.Value), IIf(l_dataTable.Rows(0)("Wed_Charge_Hours") <> 0, "<a href'><b><Font Color='Black'>" & String.Format("{0:0.##}", l_dataTable.Rows(0)("Wed_Charge_Hours")) & "</Font></b></a>", "-"), "-")
                lbl_NonChgTotal_WED.Text = If(Not (l_dataTable.Rows(0)("Wed_Non_Charge_Hours") Is DBNull.Value), IIf(l_dataTable.Rows(0)("Wed_Non_Charge_Hours") <> 0, "<a href'><b><Font Color='Black'>" & String.Format("{0:0.##}", l_dataTable.Rows(0)("Wed_Non_Charge_Hours")) & "</Font></b></a>", "-"), "-")
                lbl_IntTotal_WED.Text = If(Not (l_dataTable.Rows(0)("Wed_Internal_Hours") Is DBNull.Value), IIf(l_dataTable.Rows(0)("Wed_Internal_Hours") <> 0, "<a href'><b><Font Color='Black'>" & String.Format("{0:0.##}", l_dataTable.Rows(0)("Wed_Internal_Hours")) & "</Font></b></a>", "-"), "-")
                Hrs_Entered_WED.Text = If(Not (l_dataTable.Rows(0)("Wed_Hours_Entered") Is DBNull.Value), IIf((l_dataTable.Rows(0)("Wed_Hours_Entered") <> 0), "<a href'><b><Font Color='Black'>" & String.Format("{0:0.##}", l_dataTable.Rows(0)("Wed_Hours_Entered")) & "</Font></b></a>", "-"), "-")
                Hrs_Req_WED.Text = If(Not (l_dataTable.Rows(0)("Wed_Hours_Required") Is DBNull.Value), IIf((l_dataTable.Rows(0)("Wed_Hours_Required") <> 0), "<a href'><Font Color='Black'>" & String.Format("{0:0.##}", l_dataTable.Rows(0)("Wed_Hours_Required")) & "</Font></a>", "-"), "-")
                Hrs_Rem_WED.Text = If(Not (l_dataTable.Rows(0)("Wed_Hours_Remaining") Is DBNull.Value), IIf((l_dataTable.Rows(0)("Wed_Hours_Remaining") <> 0), IIf((l_dataTable.Rows(0)("Wed_Hours_Remaining") > 0), "<a href'><b><Font Color='Brown'>" & String.Format("{0:0.##}", l_dataTable.Rows(0)("Wed_Hours_Remaining")) & "</Font></b></a>", ("<a href'><b><Font Color='Green'>(" & (String.Format("{0:0.##}", l_dataTable.Rows(0)("Wed_Hours_Remaining"))).ToString().Replace("-", "") & ")</Font></b></a>")), "-"), "-")
                ' The Wednesday efficiency label is named Slip_Eff_Wed, unlike the upper-case
                ' suffixes of the other days.
                Slip_Eff_Wed.Text = If(Not (l_dataTable.Rows(0)("Wed_Slip_Eff") Is DBNull.Value), IIf((l_dataTable.Rows(0)("Wed_Slip_Eff") <> 0), "<a href'><b><Font Color='Black'>" & String.Format("{0:0.##}", l_dataTable.Rows(0)("Wed_Slip_Eff")) & "%</Font></b></a>", "0.00%"), "0.00%")

                ' The Thursday labels read the Thu_ columns with the same rules.
                lbl_ChgTotal_THU.Text = If(Not (l_dataTable.Rows(0)("Thu_Charge_Hours") Is DBNull.Value), IIf(l_dataTable.Rows(0)("Thu_Charge_Hours") <> 0, "<a href'><b><Font Color='Black'>" & String.Format("{0:0.##}", l_dataTable.Rows(0)("Thu_Charge_Hours")) & "</Font></b></a>", "-"), "-")
                lbl_NonChgTotal_THU.Text = If(Not (l_dataTable.Rows(0)("Thu_Non_Charge_Hours") Is DBNull.Value), IIf(l_dataTable.Rows(0)("Thu_Non_Charge_Hours") <> 0, "<a href'><b><Font Color='Black'>" & String.Format("{0:0.##}", l_dataTable.Rows(0)("Thu_Non_Charge_Hours")) & "</Font></b></a>", "-"), "-")
                lbl_IntTotal_THU.Text = If(Not (l_dataTable.Rows(0)("Thu_Internal_Hours") Is DBNull.Value), IIf(l_dataTable.Rows(0)("Thu_Internal_Hours") <> 0, "<a href'><b><Font Color='Black'>" & String.Format("{0:0.##}", l_dataTable.Rows(0)("Thu_Internal_Hours")) & "</Font></b></a>", "-"), "-")
                Hrs_Entered_THU.Text = If(Not (l_dataTable.Rows(0)("Thu_Hours_Entered") Is DBNull.Value), IIf((l_dataTable.Rows(0)("Thu_Hours_Entered") <> 0), "<a href'><b><Font Color='Black'>" & String.Format("{0:0.##}", l_dataTable.Rows(0)("Thu_Hours_Entered")) & "</Font></b></a>", "-"), "-")
                Hrs_Req_THU.Text = If(Not (l_dataTable.Rows(0)("Thu_Hours_Required") Is DBNull.Value), IIf((l_dataTable.Rows(0)("Thu_Hours_Required") <> 0), "<a href'><Font Color='Black'>" & String.Format("{0:0.##}", l_dataTable.Rows(0)("Thu_Hours_Required")) & "</Font></a>", "-"), "-")
                Hrs_Rem_THU.Text = If(Not (l_dataTable.Rows(0)("Thu_Hours_Remaining") Is DBNull.Value), IIf((l_dataTable.Rows(0)("Thu_Hours_Remaining") <> 0), IIf((l_dataTable.Rows(0)("Thu_Hours_Remaining") > 0), "<a href'><b><Font Color='Brown'>" & String.Format("{0:0.##}", l_dataTable.Rows(0)("Thu_Hours_Remaining")) & "</Font></b></a>", ("<a href'><b><Font Color='Green'>(" & (String.Format("{0:0.##}", l_dataTable.Rows(0)("Thu_Hours_Remaining"))).ToString().Replace("-", "") & ")</Font></b></a>")), "-"), "-")
                Slip_Eff_THU.Text = If(Not (l_dataTable.Rows(0)("Thu_Slip_Eff") Is DBNull.Value), IIf((l_dataTable.Rows(0)("Thu_Slip_Eff") <> 0), "<a href'><b><Font Color='Black'>" & String.Format("{0:0.##}", l_dataTable.Rows(0)("Thu_Slip_Eff")) & "%</Font></b></a>", "0.00%"), "0.00%")

                ' The Friday labels read the Fri_ columns with the same rules.
                lbl_ChgTotal_FRI.Text = If(Not (l_dataTable.Rows(0)("Fri_Charge_Hours") Is DBNull.Value), IIf(l_dataTable.Rows(0)("Fri_Charge_Hours") <> 0, "<a href'><b><Font Color='Black'>" & String.Format("{0:0.##}", l_dataTable.Rows(0)("Fri_Charge_Hours")) & "</Font></b></a>", "-"), "-")
                lbl_NonChgTotal_FRI.Text = If(Not (l_dataTable.Rows(0)("Fri_Non_Charge_Hours") Is DBNull.Value), IIf(l_dataTable.Rows(0)("Fri_Non_Charge_Hours") <> 0, "<a href'><b><Font Color='Black'>" & String.Format("{0:0.##}", l_dataTable.Rows(0)("Fri_Non_Charge_Hours")) & "</Font></b></a>", "-"), "-")
                lbl_IntTotal_FRI.Text = If(Not (l_dataTable.Rows(0)("Fri_Internal_Hours") Is DBNull.Value), IIf(l_dataTable.Rows(0)("Fri_Internal_Hours") <> 0, "<a href'><b><Font Color='Black'>" & String.Format("{0:0.##}", l_dataTable.Rows(0)("Fri_Internal_Hours")) & "</Font></b></a>", "-"), "-")
                Hrs_Entered_FRI.Text = If(Not (l_dataTable.Rows(0)("Fri_Hours_Entered") Is DBNull.Value), IIf((l_dataTable.Rows(0)("Fri_Hours_Entered") <> 0), "<a href'><b><Font Color='Black'>" & String.Format("{0:0.##}", l_dataTable.Rows(0)("Fri_Hours_Entered")) & "</Font></b></a>", "-"), "-")
                Hrs_Req_FRI.Text = If(Not (l_dataTable.Rows(0)("Fri_Hours_Required") Is DBNull.Value), IIf((l_dataTable.Rows(0)("Fri_Hours_Required") <> 0), "<a href'><Font Color='Black'>" & String.Format("{0:0.##}", l_dataTable.Rows(0)("Fri_Hours_Required")) & "</Font></a>", "-"), "-")
                Hrs_Rem_FRI.Text = If(Not (l_dataTable.Rows(0)("Fri_Hours_Remaining") Is DBNull.Value), IIf((l_dataTable.Rows(0)("Fri_Hours_Remaining") <> 0), IIf((l_dataTable.Rows(0)("Fri_Hours_Remaining") > 0), "<a href'><b><Font Color='Brown'>" & String.Format("{0:0.##}", l_dataTable.Rows(0)("Fri_Hours_Remaining")) & "</Font></b></a>", ("<a href'><b><Font Color='Green'>(" & (String.Format("{0:0.##}", l_dataTable.Rows(0)("Fri_Hours_Remaining"))).ToString().Replace("-", "") & ")</Font></b></a>")), "-"), "-")
                Slip_Eff_FRI.Text = If(Not (l_dataTable.Rows(0)("Fri_Slip_Eff") Is DBNull.Value), IIf((l_dataTable.Rows(0)("Fri_Slip_Eff") <> 0), "<a href'><b><Font Color='Black'>" & String.Format("{0:0.##}", l_dataTable.Rows(0)("Fri_Slip_Eff")) & "%</Font></b></a>", "0.00%"), "0.00%")

                ' The Saturday labels read the Sat_ columns with the same rules and finish filling
                ' the summary.
                lbl_ChgTotal_SAT.Text = If(Not (l_dataTable.Rows(0)("Sat_Charge_Hours") Is DBNull.Value), IIf(l_dataTable.Rows(0)("Sat_Charge_Hours") <> 0, "<a href'><b><Font Color='Black'>" & String.Format("{0:0.##}", l_dataTable.Rows(0)("Sat_Charge_Hours")) & "</Font></b></a>", "-"), "-")
                lbl_NonChgTotal_SAT.Text = If(Not (l_dataTable.Rows(0)("Sat_Non_Charge_Hours") Is DBNull.Value), IIf(l_dataTable.Rows(0)("Sat_Non_Charge_Hours") <> 0, "<a href'><b><Font Color='Black'>" & String.Format("{0:0.##}", l_dataTable.Rows(0)("Sat_Non_Charge_Hours")) & "</Font></b></a>", "-"), "-")
                lbl_IntTotal_SAT.Text = If(Not (l_dataTable.Rows(0)("Sat_Internal_Hours") Is DBNull.Value), IIf(l_dataTable.Rows(0)("Sat_Internal_Hours") <> 0, "<a href'><b><Font Color='Black'>" & String.Format("{0:0.##}", l_dataTable.Rows(0)("Sat_Internal_Hours")) & "</Font></b></a>", "-"), "-")
                Hrs_Entered_SAT.Text = If(Not (l_dataTable.Rows(0)("Sat_Hours_Entered") Is DBNull.Value), IIf((l_dataTable.Rows(0)("Sat_Hours_Entered") <> 0), "<a href'><b><Font Color='Black'>" & String.Format("{0:0.##}", l_dataTable.Rows(0)("Sat_Hours_Entered")) & "</Font></b></a>", "-"), "-")
                Hrs_Req_SAT.Text = If(Not (l_dataTable.Rows(0)("Sat_Hours_Required") Is DBNull.Value), IIf((l_dataTable.Rows(0)("Sat_Hours_Required") <> 0), "<a href'><Font Color='Black'>" & String.Format("{0:0.##}", l_dataTable.Rows(0)("Sat_Hours_Required")) & "</Font></a>", "-"), "-")
                Hrs_Rem_SAT.Text = If(Not (l_dataTable.Rows(0)("Sat_Hours_Remaining") Is DBNull.Value), IIf((l_dataTable.Rows(0)("Sat_Hours_Remaining") <> 0), IIf((l_dataTable.Rows(0)("Sat_Hours_Remaining") > 0), "<a href'><b><Font Color='Brown'>" & String.Format("{0:0.##}", l_dataTable.Rows(0)("Sat_Hours_Remaining")) & "</Font></b></a>", ("<a href'><b><Font Color='Green'>(" & (String.Format("{0:0.##}", l_dataTable.Rows(0)("Sat_Hours_Remaining"))).ToString().Replace("-", "") & ")</Font></b></a>")), "-"), "-")
                ' For example, Saturday efficiency of 37.5 shows as 37.5%.
                Slip_Eff_SAT.Text = If(Not (l_dataTable.Rows(0)("Sat_Slip_Eff") Is DBNull.Value), IIf((l_dataTable.Rows(0)("Sat_Slip_Eff") <> 0), "<a href'><b><Font Color='Black'>" & String.Format("{0:0.##}", l_dataTable.Rows(0)("Sat_Slip_Eff")) & "%</Font></b></a>", "0.00%"), "0.00%")

            End If

        Catch ex As Exception
        End Try
    End Sub
End Class
