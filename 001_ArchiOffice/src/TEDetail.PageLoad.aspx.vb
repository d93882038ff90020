Partial Public Class TEDetail
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' A missing Session("ID") also counts as different. The timeout message is written and
        ' Response.End stops the request, so nothing below runs for a lost or changed session.
        If Session("ID") <> Session.SessionID Then
            Page.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        ' The session mode is copied to a hidden field on every request, postbacks included, so
        ' client script can read it.
        hdnAOMode.Value = Session("Mode")
        Try
            ' The Time/Expense security result is looked up again and cached in session on every
            ' request, not only on first load.
            Session("TimeExpenseSec") = Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "sd")

            ' The approved-controls panel starts hidden on every request, postbacks included.
            pnlApprovedcontrols.Visible = False
            'Clear the selected employee
            Session("TEselectedEmpID") = Nothing

            ' First load only: fills the controls and puts a fresh slip object in session. When
            ' the query string carries a valid slip Guid, that slip is loaded into the object.
            If Me.Page.IsPostBack = False Then

                'fill the EmployeeDD and ProjectDD ,rate type,rateDD,charegeable
                lf_fillControl()
                'Reset the timmer settings after postback if any
                lf_SetTimerSettngs()

                ' The new object goes into session before the query string is read. A page opened
                ' without a usable SlipID therefore keeps an empty slip in state New.
                Session("_timeExpObj") = New Time_Expense
                ' Both hidden state fields start as "NEW" even when an existing slip is loaded
                ' below. The object's own State is what marks a loaded slip.
                Hiddenstate.Value = "NEW"
                datastate.Value = "NEW"
                lf_SetTaxCustomLable()
                If Me.Page.Request.QueryString.Count > 0 Then
                    _slipID = Me.Page.Request.QueryString("SlipID")
                    ' A missing SlipID becomes "", and single quotes and outer spaces are removed
                    ' before the Guid check.
                    _slipID = If(Not String.IsNullOrEmpty(_slipID), _slipID.Replace("'", "").Trim(), "")

                    _timeexpenseObj = Session("_timeExpObj")

                    Dim _slipUID As Guid
                    ' Values that are not Guids, such as "0", skip loading entirely, and the page
                    ' stays on the new empty slip.
                    If ((Not String.IsNullOrEmpty(_slipID)) AndAlso (Guid.TryParse(_slipID, _slipUID))) Then
                        _slipDetail = Time_Expense.gf_GetTimeExpenseDetail(Guid.Parse(_slipID))
                        ' Exit Sub still runs the Finally block, so the hidden IDs below are set
                        ' from the unloaded new object.
                        If _slipDetail Is Nothing OrElse _slipDetail.Rows.Count = 0 Then
                            Exit Sub
                        End If
                        ' Only the first returned row is used.
                        _row = _slipDetail.Rows(0)
                        'assign the projectid and projectname to hidden field
                        Me.HiddenProjectName.Value = System.Guid.Empty.ToString

                        'Fill the time_expense object from the selected row
                        TypeHelper.gf_FillObjectProperties(_timeexpenseObj, _row)
                        ' Project name and number are set by hand after the generic property fill,
                        ' from the row's Project_Name and project_number columns.
                        _timeexpenseObj.clc_project_name = _row("Project_Name").ToString
                        _timeexpenseObj.clc_project_number = _row("project_number").ToString
                        ' The hidden project field keeps the empty Guid set above unless this line
                        ' is reached.
                        Me.HiddenProjectName.Value = _timeexpenseObj.project_id.ToString

                        'Set the boolean value of flag_slip_approval 
                        If String.IsNullOrEmpty(_row("flag_slip_approval").ToString) = False AndAlso _row("flag_slip_approval").ToString <> "0" Then
                            ' Any value other than "" or "0" counts as requiring approval. For
                            ' example, "1" gives 1, while DBNull, whose ToString is "", gives 0.
                            _timeexpenseObj.clc_project_requires_approval = 1
                        Else
                            _timeexpenseObj.clc_project_requires_approval = 0
                        End If

                        ' set the state to Old so that in case of page post back Time_Expense.gf_SaveTimeExpense udpate old row
                        _timeexpenseObj.State = BoState.Old


                        'set the control on the bases of row value like display amount , select employee,project,role,unit in the dropdown
                        fp_InitilizeControl()

                    End If
                End If

            End If                          'end if of Ispostback 

            ' Postbacks are routed by the trimmed name of the posting control. Three names are
            ' handled, and any other name falls through.
            If Page.IsPostBack AndAlso Not IsNothing(Request.Form(postEventSourceID)) Then

                If Request.Form(postEventSourceID).Trim = "btnsaveNew" Then
                    ' Save with the save-new flag set. The hidden states are then reset to "NEW"
                    ' so the next save creates a slip rather than updating one.
                    Save_Click(Nothing, Nothing, True)
                    Hiddenstate.Value = "NEW"
                    datastate.Value = "NEW"
                ElseIf (Request.Form(postEventSourceID).Trim = "selctrowid") Then
                    Dim newId = rowid.Value
                    ' Non-numeric input selects row 0. IsNumeric accepts "2.6", which
                    ' Convert.ToInt16 rounds to 3.
                    If Not IsNumeric(newId) Then newId = 0
                    gridDetails.SelectRow(Convert.ToInt16(newId))

                ElseIf (Request.Form(postEventSourceID).Trim = "markasbilled") Then
                    ' Handles the "markasbilled" postback name.
                    MarkSlipasBilled()
                End If

            End If

            ''set the global time_expense class object
            _timeexpenseObj = Session("_timeExpObj")


            'In detail view mantain scroll position on postback
            Me.Page.MaintainScrollPositionOnPostBack = True

        Catch ex As Exception
            ' On first load errors are swallowed and the page still renders. On postback they are
            ' rethrown after the Finally block runs.
            If Page.IsPostBack Then Throw
        Finally

            'TO automatically handle Date format on TE due Page Load
            AOCulture.gf_AddDateFormatAndCurrencyInfo(Me)
            'client side date format
            JS.RegisterHiddenField("hdnFlavour", TimeLockRegLic.gs_ProdFlavorFullName)
            ' The product flavour and mode go into hidden fields for client script, even after an
            ' error.
            JS.RegisterHiddenField("hdnMode", mdlGlobalDeclarations.gs_ProductMode)


            ' A row-selection postback leaves CslipID and the navigation list in session as they
            ' were.
            If Not IsNothing(Request.Form(postEventSourceID)) AndAlso Request.Form(postEventSourceID).Trim = "selctrowid" Then
                'do nothing
            Else
                If _timeexpenseObj IsNot Nothing Then
                    ' New objects, and any request with TENew in the query string, also clear the
                    ' navigation list. Loaded slips keep theirs.
                    If _timeexpenseObj.State = BoState.New OrElse Me.Page.Request.QueryString("TENew") IsNot Nothing Then
                        ' CslipID always holds the Guid wrapped in single quotes, for example
                        ' "'<guid>'".
                        Session("CslipID") = "'" + _timeexpenseObj.time_expense_id.ToString + "'"
                        Session("slipsNavigationID") = Nothing
                    Else
                        Session("CslipID") = "'" + _timeexpenseObj.time_expense_id.ToString + "'"
                    End If
                Else
                    ' With no slip object, the quoted empty Guid is used and navigation is
                    ' cleared.
                    Session("CslipID") = "'" + System.Guid.Empty.ToString + "'"
                    Session("slipsNavigationID") = Nothing
                End If
            End If

            'to avoid null reference exception check Time_Expense.state for In New objectNo pop-up will be displayed after clicking on Back To List Menu 
            hdncurrentID.Value = Session("CslipID")

            ' The client gets the navigation list when one exists, otherwise the single current
            ' ID.
            If Not (Session("slipsNavigationID")) Is Nothing Then
                hdnIDcollection.Value = Session("slipsNavigationID")
            Else
                hdnIDcollection.Value = Session("CslipID")
            End If
            ' ".|" and the total slip count are appended. A CslipID of "'X'" with TotalSlips 5
            ' gives "'X'.|5".
            hdnIDcollection.Value = hdnIDcollection.Value & ".|" & Time_Expense.TotalSlips.ToString


            If Not IsPostBack Then
                ' A page view is recorded once per first load, keyed by the slip's Guid, which is
                ' the empty Guid for a new slip.
                AOCulture.gf_SaveUserPageView(Me, Security.SecModules.TimeExpense, "TEDetail", _timeexpenseObj.time_expense_id.ToString)
            End If

        End Try

    End Sub

    ''' <summary>
    ''' With isBtnSaveNewClicked True, dropdown filling is skipped and the form is only cleared.
    ''' User preferences are applied in both cases. Any error ends the method silently, leaving the
    ''' later steps undone.
    ''' </summary>
    Private Sub lf_fillControl(Optional ByVal isBtnSaveNewClicked As Boolean = False)

        Try

            If isBtnSaveNewClicked = False Then
                'if the time_expese slip is being created for first time
                'fill the dropdown , Role and Employee
                fp_FillEmployeeDD()

                'set the project dropdown and time expenise grid
                If TimeLockRegLic.gs_ProdFlavorFullName.ToUpper() = "ENTERPRISE" Then
                    ' The grid date must be set first and the project list filled before the grid,
                    ' because fp_FillTEGrid filters on Session("gridDate") and
                    ' ddProject.SelectedValue.
                    fp_SetGridDate()
                    fp_FillProjectDD()
                    fp_FillTEGrid()

                    'Select the logged in user if no employee is selected
                    If Session("DVEMP") Is Nothing Then
                        ' fp_FillTEGrid stores DVEMP when it succeeds, even as "", so this runs
                        ' only when that fill stopped early. If the user is not listed,
                        ' FindByValue returns Nothing and the exception ends the method through
                        ' its Catch.
                        Me.ddEmployee.Items.FindByValue(Session("gs_user_id").ToString).Selected = True
                    End If
                Else
                    ' Non-enterprise flavours get an empty employee list.
                    ddEmployee.Items.Clear()
                End If

                fp_FillRateTypeDD()

                fp_FillChargeTypeDD()
                fp_FillRolesDD()
                fp_FillddExpenseTypeDD()

                'fill the grid date text box
                If (Not Session("gridDate") Is Nothing) AndAlso (IsDate(Session("gridDate"))) Then
                    ' The pattern gives the abbreviated weekday, month and two-digit day, then the
                    ' year with no space after the comma.
                    Me.txtGridDate.Text = String.Format("{0:ddd, MMM dd,yyyy}", CDate(Session("gridDate")))

                Else
                    txtGridDate.Text = String.Format("{0:ddd, MMM dd,yyyy}", DateTime.Now)
                    ' The text shows Now while the session keeps Today, so both name the same day.
                    Session("gridDate") = Today()
                End If

            Else
                ' The save-new path only clears the form and keeps the already filled lists.
                fp_ClearControls()

            End If


            ' Preference defaults apply only to new slips: no SlipID, SlipID "0", or TENew
            ' present.
            If (Me.Page.Request.QueryString("SlipID") Is Nothing OrElse Me.Page.Request.QueryString("SlipID") = "0") OrElse (Me.Page.Request.QueryString("TENew") IsNot Nothing) Then

                'if the user is on my preference page then assing the preference to the fields else assning the active desired settings
                If TimeAndExpense.gf_GetUserPrefSetting(Me).defaultProject = "PREV" AndAlso TimeAndExpense.gf_GetUserPrefSetting(Me).hasProjectID = False Then
                    'get the fill setting
                    TimeAndExpense.gf_GetUserPrefSetting(Me, Nothing, True)
                ElseIf Me.Page.Request.QueryString("TENew") IsNot Nothing AndAlso TimeAndExpense.gf_GetUserPrefSetting(Me).defaultProject = "PREV" Then
                    'get the fill setting
                    TimeAndExpense.gf_GetUserPrefSetting(Me, Nothing, True)
                End If
            End If

            'setting the the current date
            Dim userTmeExpsetngCurr As TimeAndExpense.UserTESetting = TimeAndExpense.gf_GetUserPrefSetting(Me)
            ' For a Date, "<> Nothing" compares against DateTime.MinValue, so an unset preference
            ' date leaves the date box empty.
            If userTmeExpsetngCurr.time_expense_slip_date <> Nothing Then
                Me.txtDate.Text = String.Format("{0:ddd, MMM dd,yyyy}", TimeAndExpense.gf_GetUserPrefSetting(Me).time_expense_slip_date)
                If Not _timeexpenseObj Is Nothing Then
                    _timeexpenseObj.slip_date = TimeAndExpense.gf_GetUserPrefSetting(Me).time_expense_slip_date
                End If
            Else
                Me.txtDate.Text = String.Empty
            End If
            'setting current date from client machine
            If TimeAndExpense.gf_GetUserPrefSetting(Me).flagIsCurrentDate = True AndAlso Session("ClientDate") IsNot Nothing Then
                ' When the preference asks for the current date and the client date is in session,
                ' it overrides the preference date. The slip gets only its date part.
                Me.txtDate.Text = String.Format("{0:ddd, MMM dd,yyyy}", Session("ClientDate"))
                If _timeexpenseObj IsNot Nothing Then _timeexpenseObj.slip_date = Session("ClientDate").Date
            End If

            'set the employee default setting
            Dim selectedEmployee As Guid = Guid.Empty
            ' An empty-Guid employee preference skips the whole employee block, and
            ' selectedEmployee stays Guid.Empty for the member lookup below.
            If Not TimeAndExpense.gf_GetUserPrefSetting(Me).time_expense_slip_emp = System.Guid.Empty Then
                selectedEmployee = TimeAndExpense.gf_GetUserPrefSetting(Me).time_expense_slip_emp

                ' Whether the date box was blank is saved before the change handler runs. Anything
                ' the handler puts there is discarded afterwards when it was blank before.
                Dim isDateNull As Boolean = If(String.IsNullOrEmpty(txtDate.Text), True, False)

                ' The employee change handler is called with no sender or event arguments.
                Me.ddEmployee_SelectedIndexChanged(Nothing, Nothing)
                ' The selection is cleared first because a DropDownList with two selected items
                ' throws when rendered.
                Me.ddlteemployee.SelectedIndex = -1

                ' If the preferred employee is not listed, selectedEmployee keeps the preference
                ' Guid and the name fields are left unchanged.
                If Me.ddlteemployee.Items.FindByValue(selectedEmployee.ToString()) IsNot Nothing Then
                    Me.ddlteemployee.Items.FindByValue(selectedEmployee.ToString()).Selected = True
                    Me.txtEmpName.Text = Me.ddlteemployee.SelectedItem.Text
                    Me.HiddenEmpName.Value = Me.ddlteemployee.SelectedValue
                    ' get the selected employee id
                    selectedEmployee = Guid.Parse(Me.HiddenEmpName.Value.Trim)
                End If
                If isDateNull = True Then
                    Me.txtDate.Text = String.Empty
                End If
            End If

            Dim UserTmeExpsetng As TimeAndExpense.UserTESetting = TimeAndExpense.gf_GetUserPrefSetting(Me)
            ' The project preference drives the project hidden fields, the task flag, tax detail
            ' and the employee's rate and role.
            If UserTmeExpsetng.time_expense_slip_proj_id <> System.Guid.Empty Then

                'assign the projectid and projectname to hidden field
                Me.HiddenProjectName.Value = TimeAndExpense.gf_GetUserPrefSetting(Me).time_expense_slip_proj_id.ToString

                ' ISNULL makes a null task flag read as 0. Each returned row overwrites the
                ' fields, so the last row wins.
                Dim dt As DataTable = TypeHelper.gf_GetDataTable("select ISNULL(flag_use_tasks_for_time, 0) as futft,project_name,project_number from project where project_id='" + Me.HiddenProjectName.Value + "'")

                'Get the project ID
                For Each projectRow In dt.Rows
                    'assign the projectid and projectname to hidden field
                    Me.Hiddenusertaskfortask.Value = If(projectRow("futft").ToString() = "1", "1", "0")

                    Me.pname.Value = projectRow("project_name")
                    Me.pnumber.Value = projectRow("project_number")
                Next

                Dim proj_id As Guid
                ' The parse guards the tax and member lookups against a malformed hidden value.
                If Guid.TryParse(Me.HiddenProjectName.Value, proj_id) Then
                    'Hide tax controls for those cases in which no tax can be applied
                    lf_setTaxRelatedDetail(proj_id)
                    ' The lookup uses selectedEmployee, which is Guid.Empty when no employee
                    ' preference was set.
                    Dim dt_member As DataTable = Project_member.gf_GetMemberDetail(selectedEmployee, proj_id)

                    If dt_member IsNot Nothing AndAlso dt_member.Rows.Count > 0 Then


                        ''save employee rate as current employee rate
                        Me.txtRate.Text = AOCulture.gf_ApplyCurrencyFormat(dt_member.Rows(0)(0), 3)
                        ' Column 0 is the employee's rate. The text box shows it with three
                        ' decimals, while the hidden field keeps the raw value.
                        hdnempRate.Value = dt_member.Rows(0)(0)
                        ' Column 1 is matched by role text. Column 2 is used by value only when
                        ' column 1 is DBNull.
                        If dt_member.Rows(0)(1) IsNot DBNull.Value Then
                            If (Me.ddRole.Items.FindByText(dt_member.Rows(0)(1).ToString) IsNot Nothing) Then
                                Me.ddRole.SelectedIndex = -1
                                Me.ddRole.Items.FindByText(dt_member.Rows(0)(1).ToString).Selected = True
                            End If
                        ElseIf dt_member.Rows(0)(2) IsNot DBNull.Value Then
                            Me.ddRole.SelectedIndex = -1
                            ' This FindByValue result is used without a Nothing check, so an
                            ' unlisted value throws into the method's Catch.
                            Me.ddRole.Items.FindByValue(dt_member.Rows(0)(2).ToString).Selected = True
                        End If

                    End If

                End If

            End If

            ' The case-insensitive "EXPENSE" selects an expense slip. Any other value, including
            ' "", selects time.
            If TimeAndExpense.gf_GetUserPrefSetting(Me).time_expense_slip_type.ToUpper = "EXPENSE" Then
                Me.optExpense.Checked = True
                _istime = False
            Else
                Me.optExpense.Checked = False
                _istime = True
            End If

        Catch ex As Exception
            'do nothing
        End Try

    End Sub

    ''' <summary>
    ''' Picks the grid date by priority: the date already in session, else the TEDate query value,
    ''' else the selected employee's latest slip date. The chosen value is then stored back in
    ''' session.
    ''' </summary>
    Private Sub fp_SetGridDate()
        Dim strdate As String
        Try
            'Date change from calender after selecting employee in time/exp detail page.
            If (Session("gridDate") IsNot Nothing) AndAlso (IsDate(Session("gridDate"))) Then
                strdate = CStr(Session("gridDate"))
            Else
                ' In VB a missing query value equals "", so an absent TEDate takes this branch.
                If Request.QueryString("TEDate") = "" Then
                    'Grid date should be the date of last time sheet enter
                    strdate = mdlData.gf_ExecuteQueryScalar("SELECT MAX(Slip_Date) FROM Time_Expense WHERE user_ID='" & Me.ddEmployee.SelectedValue.Replace("'", "''") & "' ", Session("cnGlobal"))
                    If IsDate(strdate) Then
                        ' The text is built from the English weekday name cut to three letters, an
                        ' unpadded day, the culture's "MMM" month and the year. This differs from
                        ' the "ddd, MMM dd,yyyy" pattern used elsewhere.
                        Me.txtGridDate.Text = CDate(strdate).DayOfWeek.ToString.Substring(0, 3) + ", " & CDate(strdate).Day & " " & CDate(strdate).ToString("MMM") & ", " & CDate(strdate).Year
                    End If
                Else
                    ' The query date is parsed with CDate and turned back into a string in the
                    ' current culture.
                    strdate = CDate(Request.QueryString("TEDate"))
                    Me.txtGridDate.Text = CDate(Request.QueryString("TEDate")).DayOfWeek.ToString.Substring(0, 3) + ", " & CDate(Request.QueryString("TEDate")).Day & " " & CDate(Request.QueryString("TEDate")).ToString("MMM") & ", " & CDate(Request.QueryString("TEDate")).Year
                End If

            End If

            ' Stored from every branch, including when the latest-slip query returned nothing
            ' usable.
            Session("gridDate") = strdate
        Catch ex As Exception
            'do nothing
        End Try
    End Sub

    Private Sub fp_FillTEGrid(Optional ByVal pChoice As String = "ALL")
        Dim SQLQuery As String
        Try

            ' Non-enterprise flavours show no grid.
            If TimeLockRegLic.gs_ProdFlavorFullName.ToUpper() <> "ENTERPRISE" Then
                Exit Sub
            End If

            Dim dt As DataTable
            SQLQuery = "SELECT "
            SQLQuery += "time_expense_id AS TEID,"
            SQLQuery += "CASE Slip_Type_Id WHEN 1 THEN 'Time' ELSE 'Expense' END AS TE_Type,"
            SQLQuery += "p.project_name as  Project,"
            ' Hours are turned into text, with null shown as 0. The raw hours column is selected
            ' again at the end.
            SQLQuery += "isnull( CONVERT(VARCHAR(10),Hours) ,0)AS Hours,"
            ' Rows get a colour by slip type: type 1 is time, anything else is expense.
            SQLQuery += "CASE Slip_Type_Id WHEN 1 THEN '#B5D2EC' ELSE '#C0D8A8' END AS BackColor,"
            SQLQuery += "isnull(total,0) as total, "
            SQLQuery += " hours "
            SQLQuery += "FROM Time_Expense TE left join project P on TE.project_id=P.project_id "

            If ddEmployee.SelectedValue <> "" AndAlso ddEmployee.SelectedValue <> Guid.Empty.ToString Then

                ' Unless the user holds both view_all and view_hours_all, the grid is limited to
                ' the logged-in user whatever employee is chosen.
                If Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "view_all") = False OrElse Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "view_hours_all") = False Then

                    SQLQuery = SQLQuery & " WHERE TE.user_id ='" + Session("gs_user_id").ToString + "' "

                Else
                    SQLQuery = SQLQuery & " WHERE user_ID='" & ddEmployee.SelectedValue.Replace("'", "''") & "' "
                End If
            Else
                ' An empty or empty-Guid employee choice does not filter by user. The "1=1" keeps
                ' the AND clauses that follow valid.
                SQLQuery += "WHERE 1=1 "
            End If
            ' This user filter is added even when the WHERE clause already holds it. Repeating the
            ' same condition does not change the result.
            If Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "view_all") = False OrElse Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "view_hours_all") = False Then
                SQLQuery = SQLQuery & " and TE.user_id ='" + Session("gs_user_id").ToString + "' "
            End If

            'Hiding the grid if settings is cleared
            If ddProject.SelectedValue <> "" Then
                SQLQuery += "AND te.project_id='" & ddProject.SelectedValue.Replace("'", "''") & "' "
            Else
                ' An empty project choice adds no project filter.
                SQLQuery += "AND 1=1 "
            End If

            ' Only slips on the grid date are shown. An unconvertible session date throws here,
            ' and the grid stays unbound.
            SQLQuery += "AND slip_date ='" & gf_GetMeDate(CDate(Session("gridDate"))) & "' "
            SQLQuery += "ORDER BY Slip_Date "

            dt = New DataTable
            dt = gf_GetDataTable2(CType(Session("cnGlobal"), System.Data.SqlClient.SqlConnection), SQLQuery)
            Me.gridDetails.DataSource = dt
            ' The bound table is kept in ViewState under "CommunicationDetails".
            ViewState("CommunicationDetails") = gridDetails.DataSource

            Me.gridDetails.DataBind()

            ' The employee and project choices used for this grid are kept in session as DVEMP and
            ' DVPRJ.
            Session("DVEMP") = ddEmployee.SelectedValue
            Session("DVPRJ") = ddProject.SelectedValue

            ' Only a row-selection postback rebuilds the navigation list.
            If Not IsNothing(Request.Form(postEventSourceID)) AndAlso Request.Form(postEventSourceID).Trim = "selctrowid" Then

                If (Not dt Is Nothing) AndAlso (dt.Rows.Count > 0) Then
                    ' TEIDs are joined in grid order without quotes, so three rows give "a,b,c".
                    Dim slipsid As String = String.Join(",", dt.AsEnumerable().Select(Function(ss) ss("TEID").ToString()).ToArray)
                    If Not String.IsNullOrEmpty(slipsid) Then
                        Session("slipsid") = slipsid
                        ' The same list becomes the navigation list, which Page_Load sends to the
                        ' client in place of the single current ID.
                        Session("slipsNavigationID") = slipsid
                    End If
                End If
            End If

        Catch ex As Exception
            'do nnothing
        End Try
    End Sub

End Class
