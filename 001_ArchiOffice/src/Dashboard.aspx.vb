Imports System.Web.UI.WebControls
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI.DataVisualization.Charting
Imports System.Drawing
Imports System.Web.Security
Imports System.Web
Imports System.Web.Services
Public Class Dashboard
    Inherits System.Web.UI.Page
    Dim sqlNative As SQLNative
    ''' <summary>
    ''' Scratch table used only by fp_GetDashboardSettings, which fills it from the home table and
    ''' sets it back to Nothing in its Finally block.
    ''' </summary>
    Dim f_dt As DataTable = Nothing
    ''' <summary>
    ''' Scratch SQL text shared by most loaders. Each loader overwrites it, so its value has meaning
    ''' only inside the method that last set it and must not be read across calls.
    ''' </summary>
    Dim f_sql As String = ""
    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents info As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblMainMessage As System.Web.UI.WebControls.Label
    Protected WithEvents pnlBottom As System.Web.UI.WebControls.Panel
    Protected WithEvents Label5 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents chkTE As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkAandM As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkToDo As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkNews As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkContacts As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkProjects As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkProjectsPerformance As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkConnectedUsers As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkInvoicing As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkProfitability As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkAR As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkRealization As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkTEChart As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkHours As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkPayments As System.Web.UI.WebControls.CheckBox
    Protected WithEvents DL_NewsAndUpdates As System.Web.UI.WebControls.DataList
    Protected WithEvents Label7 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents LinkButton1 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents LinkButton3 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents LinkButton2 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents grid_Contacts As System.Web.UI.WebControls.GridView
    Protected WithEvents divInfoContacts As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents txt_AandM As System.Web.UI.WebControls.TextBox
    Protected WithEvents Label2 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lnk_NewAppointment As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnk_ListAppointment As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnk_FindAppointment As System.Web.UI.WebControls.LinkButton
    Protected WithEvents grid_Appointments_Dashboard As System.Web.UI.WebControls.GridView
    Protected WithEvents divInfoAppointments As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblTotalEvents As System.Web.UI.WebControls.Label
    Protected WithEvents lblTotalEventsDisplay As System.Web.UI.WebControls.Label
    Protected WithEvents Label3 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents frameInv As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents Label6 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents frameAR As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents Label11 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents frameHR As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents Label12 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents frameTE As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents txt_TEDate As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblcurrentform As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lnk_NewTE As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnk_ListTE As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnk_FindTE As System.Web.UI.WebControls.LinkButton
    Protected WithEvents grid_TimeAndExpense_Dashboard As System.Web.UI.WebControls.GridView
    Protected WithEvents divInfoTE As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblTotalsTE As System.Web.UI.WebControls.Label
    Protected WithEvents lblTotalHrs As System.Web.UI.WebControls.Label
    Protected WithEvents lblTotalExp As System.Web.UI.WebControls.Label
    Protected WithEvents Label8 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents LinkButton4 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents LinkButton6 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents LinkButton5 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents grid_Projects As System.Web.UI.WebControls.GridView
    Protected WithEvents divInfoProjects As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents txt_TodoDate As System.Web.UI.WebControls.TextBox
    Protected WithEvents Label1 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lnk_NewToDo As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnk_ListToDo As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnk_FindToDo As System.Web.UI.WebControls.LinkButton
    Protected WithEvents grid_ToDo_Dashboard As System.Web.UI.WebControls.GridView
    Protected WithEvents divInfoToDo As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblTotalsToDo As System.Web.UI.WebControls.Label
    Protected WithEvents lblTotalsToDoDisplay As System.Web.UI.WebControls.Label
    Protected WithEvents Label4 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents frameProfitability As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents Label9 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents frameRealization As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents Label10 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents grid_project_performance As System.Web.UI.WebControls.GridView
    Protected WithEvents div5 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents grdConnectedUsers As System.Web.UI.WebControls.GridView
    Protected WithEvents Label15 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents frmPayments As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblDateRange As System.Web.UI.WebControls.Label
    Protected WithEvents ChartsDateRange As Global.LorleNia.DateTimeRangeSelector
    Protected WithEvents chkExcludeCM As System.Web.UI.WebControls.CheckBox
    Protected WithEvents lblPrincipal As System.Web.UI.WebControls.Label
    Protected WithEvents txtPrincipal As System.Web.UI.WebControls.TextBox
    Protected WithEvents chkPrincipal As System.Web.UI.WebControls.CheckBoxList
    Protected WithEvents chkPrincipalPP As System.Web.UI.WebControls.CheckBoxList
    Protected WithEvents chkDepartment As System.Web.UI.WebControls.CheckBoxList
    Protected WithEvents lblDepartment As System.Web.UI.WebControls.Label
    Protected WithEvents txtDepartment As System.Web.UI.WebControls.TextBox
    Protected WithEvents chkActiveProjects As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkLeader As System.Web.UI.WebControls.CheckBoxList
    Protected WithEvents lblLeader As System.Web.UI.WebControls.Label
    Protected WithEvents txtLeader As System.Web.UI.WebControls.TextBox
    Protected WithEvents Label13 As System.Web.UI.WebControls.Label
    Protected WithEvents rdlCharge As System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents Label14 As System.Web.UI.WebControls.Label
    Protected WithEvents rdlReimbursable As System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents btnSaveFilters As System.Web.UI.WebControls.Button
    ''' <summary>
    ''' Receives the stored DashboardState setting, trimmed, on every request through
    ''' fp_GetDashboardState, postbacks included.
    ''' </summary>
    Protected WithEvents hdnDashboardState As System.Web.UI.WebControls.HiddenField
    ''' <summary>
    ''' The hdnFilters_* fields are posted back as text. fp_SetFiltersOnCharts tests them in a fixed
    ''' order and acts only on the first one equal to "True".
    ''' </summary>
    Protected WithEvents hdnFilters_Invoicing As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnFilters_Profitability As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnFilters_AR As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnFilters_TE As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnFilters_Hrs As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnFilters_Realization As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnFilters_Payments As System.Web.UI.WebControls.HiddenField
    ''' <summary>
    ''' Chart id posted with a filter save. btnSaveFilters_Click parses it as a Guid. It also
    ''' compares the upper-cased text with fixed ids to choose which principal list to read.
    ''' </summary>
    Protected WithEvents hdn_charId As System.Web.UI.WebControls.HiddenField
    ''' <summary>
    ''' Each grid loader appends one ",grid:order" entry and nothing in this class clears it. A full
    ''' first-load build appends one entry for every loader that gets past its query.
    ''' </summary>
    Protected WithEvents hndGrdSortExp As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnFilters_ProjPerformance As System.Web.UI.WebControls.HiddenField
    ''' <summary>
    ''' Set in fp_GetDashboardSettings from the time_expense row count. It falls back to 0 when the
    ''' query yields nothing numeric.
    ''' </summary>
    Protected WithEvents hdnWaitTime As System.Web.UI.WebControls.HiddenField
    Protected WithEvents crInfocontainer As System.Web.UI.WebControls.Panel
    Protected WithEvents CrDecimalSeperator As System.Web.UI.WebControls.HiddenField
    Protected WithEvents CrGroupSeperator As System.Web.UI.WebControls.HiddenField
    Protected WithEvents crTestValue As System.Web.UI.WebControls.HiddenField
    Protected WithEvents CrSymbol As System.Web.UI.WebControls.HiddenField
    ''' <summary>
    ''' Only the exact text "MM/DD/YYYY" selects month-first display of the time and appointment
    ''' dates. Any other value gives day-first display.
    ''' </summary>
    Protected WithEvents AODateFormat As System.Web.UI.WebControls.HiddenField

    ''' <summary>
    ''' Runs on every request, in this order: the session check, then client date capture, then
    ''' (first load only) settings, security and binding, and last the chart filter refresh that
    ''' also runs on postbacks.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A session whose stored ID no longer matches the current session id is treated as
        ' expired. Response.End stops the request, so nothing below runs on that session.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        ' Flavor and mode are registered as hidden fields on every request, postbacks included.
        JS.RegisterHiddenField("hdnFlavor", gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        ' HOST mode hides and unchecks the connected-users option. The hidden state holds even if
        ' fp_GetDashboardSettings later re-checks it from a saved row. Each branch picks the news
        ' source that fp_ReadNews will use; other modes keep the current gc_NewsURL.
        If Session("Mode") = "HOST" Then
            gc_NewsURL = "http://updates.example/Userservice/AOONLINE_News.txt"
            Me.chkConnectedUsers.Visible = False
            Me.chkConnectedUsers.Checked = False
        ElseIf gs_ProductMode.ToUpper = "ENGINEEROFFICE" Then
            gc_NewsURL = "http://updates.example/Userservice/EO2015_News.txt"
        End If


        ' Read on every request, so the hidden state always mirrors the stored setting rather than
        ' the posted value.
        fp_GetDashboardState(hdnDashboardState)

        Dim arr() As String
        Dim clientDate As Date

        ' Session("ClientDate") is always set by the end of this block. It uses the
        ' browser-supplied cookie when it parses, and server time otherwise. Every date default
        ' below is built from it.
        If Request.Cookies("ClientDate") IsNot Nothing Then
            Try
                arr = Request.Cookies("ClientDate")("DATE").Split(",")
                If arr.Length > 0 Then
                    ' The cookie's DATE value is read as day,month,year,hour,minute, and seconds
                    ' are always zero. The Length > 0 test does not guarantee five parts. A
                    ' shorter value throws on indexing, as does an out-of-range number, and the
                    ' Catch falls back to server time.
                    clientDate = New Date(CInt(arr(2)), CInt(arr(1)), CInt(arr(0)), CInt(arr(3)), CInt(arr(4)), 0)
                    Session("ClientDate") = clientDate
                Else
                    Session("ClientDate") = System.DateTime.Now
                End If
            Catch ex As Exception
                Session("ClientDate") = System.DateTime.Now

            End Try

        Else
            Session("ClientDate") = System.DateTime.Now
        End If

        ' Everything inside this block runs only on the first load of the page. Postbacks skip
        ' settings, security setup and grid binding.
        If Not Page.IsPostBack Then
            gp_LaunchReportCenterApplication(False)
            AOCulture.gf_AddDateFormatAndCurrencyInfo(Me)
            System.Web.HttpContext.Current.Session("DetailPage") = SecModules.System.ToString

            ' Caches the Charts security array in session. Elements 0 and 1 are read later by
            ' fp_SetSecurityForCharts and fp_BuildDashboard.
            Session("SecDashBoard") = gf_getSecurity(SecModules.Charts)

            ' The setting is requested with today's server date as its default. The same value
            ' comes back both when nothing is stored and when today was stored. In either case the
            ' T&E and milestone dates are rewritten from the client date, so they follow the
            ' browser's day. An older stored date is left alone.
            Dim selectedDate = gf_GetSettings(Session("gs_user_id"), "DASH_TEDate", FormatDateTime(Date.Now, DateFormat.ShortDate), "String")

            'Check Date if the Dash_TEDate was not overwritten in this date
            'If it what do not over write. Else write the settings to make the default date the current session date
            If selectedDate = FormatDateTime(Date.Now, DateFormat.ShortDate) Then
                gf_WriteSettings(Session("gs_user_id"), "DASH_TEDate", FormatDateTime(Session("ClientDate").Date, DateFormat.ShortDate))
                gf_WriteSettings(Session("gs_user_id"), "DASH_MilestoneDate", FormatDateTime(Session("ClientDate").Date, DateFormat.ShortDate))
            End If
            ' A pending subscription message is shown once and then cleared, so later loads in the
            ' same session skip it.
            If Not (Session("ReturnedSubscriptionValidationMsg") Is Nothing) AndAlso (Session("ReturnedSubscriptionValidationMsg") <> String.Empty) Then
                Alert.ShowDialog(Session("ReturnedSubscriptionValidationMsg"), "alertDialog")
                Session("ReturnedSubscriptionValidationMsg") = Nothing
            End If
            ' The patch notice is considered only while the session flag exists and equals False.
            ' A missing flag skips the whole block.
            If (Session("PatchUpdateNotificationClosed") IsNot Nothing) AndAlso Session("PatchUpdateNotificationClosed") = False Then

                Dim lsDetails As String = ""
                Dim arrPatchVersion() As String = Nothing
                Dim UsersListWithCommas As String

                ' The setting stores user ids with Chr(254) between them. Quoting both ends and
                ' turning each separator into ',' gives a quoted list: ids a and b become 'a','b'.
                UsersListWithCommas = gf_GetSettings("", "UsersForUpdatePatchNotification", "", "String")
                If UsersListWithCommas.Trim <> "" Then
                    UsersListWithCommas = "'" & UsersListWithCommas & "'"
                    UsersListWithCommas = UsersListWithCommas.Replace(Chr(254), "','")

                End If
                Try
                    ' Semicolons count as separators too. An empty setting leaves lsDetails empty,
                    ' arrPatchVersion stays Nothing, and the Else branch shows the notice to every
                    ' user.
                    lsDetails = Replace(UsersListWithCommas, ";", ",")
                    If lsDetails <> "" Then
                        arrPatchVersion = lsDetails.Split(",")
                        Session("ls_ShowPatchUpdateMessageTo") = UsersListWithCommas
                    End If
                    If Not (arrPatchVersion Is Nothing) Then
                        If arrPatchVersion.Length > 0 Then
                            Dim ls_searchTerm As String = "'" & Session("gs_user_id").ToString & "'"
                            ' BinarySearch needs a sorted array, so the sort must come first. Both
                            ' calls use the default string comparer. The search term is quoted
                            ' exactly like the array entries, so 'a' matches 'a'.
                            Array.Sort(arrPatchVersion)

                            Dim foundAt As Integer = Array.BinarySearch(arrPatchVersion, ls_searchTerm)
                            If foundAt >= 0 Then
                                ' gp_GetUpdates(True) is called only when one of these two session
                                ' values is already set. Otherwise the label takes whatever
                                ' Session("PatchUpdateMessage") currently holds.
                                If Not (Session("PatchUpdateMessage") Is Nothing) OrElse Not (Session("PathMessageSelectd") Is Nothing) Then
                                    Session("PatchUpdateMessage") = gp_GetUpdates(True)
                                    Session("PathMessageSelectd") = "1"
                                End If
                                lblMainMessage.Text = Session("PatchUpdateMessage")
                                ' An empty message leaves info and lblMainMessage with the
                                ' visibility they already have.
                                If lblMainMessage.Text <> "" Then
                                    info.Visible = True
                                    lblMainMessage.Visible = True
                                End If
                            Else
                                ' Users not on the list get the notice area hidden.
                                info.Visible = False
                                lblMainMessage.Visible = False
                            End If
                        End If
                    Else
                        If Not (Session("PatchUpdateMessage") Is Nothing) OrElse Not (Session("PathMessageSelectd") Is Nothing) Then
                            Session("PatchUpdateMessage") = gp_GetUpdates(True)
                            Session("PathMessageSelectd") = "1"

                        End If
                        lblMainMessage.Text = Session("PatchUpdateMessage")
                        If lblMainMessage.Text <> "" Then
                            info.Visible = True
                            lblMainMessage.Visible = True
                        End If
                    End If
                Catch ex As Exception

                End Try

            End If
            ' Saved home settings must be applied before fp_SetSecurityForCharts. Otherwise a
            ' saved checked state would override the security unchecking done there.
            fp_GetDashboardSettings()

            fp_SetSecurityForCharts()
            ' Binds every list, grid and filter list, only on first load.
            fp_BuildDashboard()
        End If

        ' Runs on every request, including postbacks.
        fp_SetFiltersOnCharts()

    End Sub
    ''' <summary>
    ''' If element 0 of the cached security array is not "1", the seven chart checkboxes are
    ''' disabled. If element 1 is not "1", they stay enabled, but the added onclick shows a message
    ''' and returns false so the box never toggles in the browser. They are also unchecked on the
    ''' server. A Nothing element skips its rule.
    ''' </summary>
    Function fp_SetSecurityForCharts()
        If Session("SecDashBoard")(0) IsNot Nothing Then
            If Session("SecDashBoard")(0) <> "1" Then
                chkInvoicing.Enabled = False
                chkProfitability.Enabled = False
                chkRealization.Enabled = False
                chkAR.Enabled = False
                chkTEChart.Enabled = False
                chkHours.Enabled = False
                chkPayments.Enabled = False

            End If
        End If
        If Session("SecDashBoard")(1) IsNot Nothing Then
            If Session("SecDashBoard")(1) <> "1" Then
                chkInvoicing.Attributes.Add("onclick", "javascript: ShowSecurityMessage('Use Charts on Home Screen','Charts'); return false;")
                chkProfitability.Attributes.Add("onclick", "javascript: ShowSecurityMessage('Use Charts on Home Screen','Charts'); return false;")
                chkRealization.Attributes.Add("onclick", "javascript: ShowSecurityMessage('Use Charts on Home Screen','Charts'); return false;")
                chkAR.Attributes.Add("onclick", "javascript: ShowSecurityMessage('Use Charts on Home Screen','Charts'); return false;")
                chkTEChart.Attributes.Add("onclick", "javascript: ShowSecurityMessage('Use Charts on Home Screen','Charts'); return false;")
                chkHours.Attributes.Add("onclick", "javascript: ShowSecurityMessage('Use Charts on Home Screen','Charts'); return false;")
                chkPayments.Attributes.Add("onclick", "javascript: ShowSecurityMessage('Use Charts on Home Screen','Charts'); return false;")

                ' Unchecking here overrides any checked state just loaded from the home settings.
                chkInvoicing.Checked = False
                chkProfitability.Checked = False
                chkRealization.Checked = False
                chkAR.Checked = False
                chkTEChart.Checked = False
                chkHours.Checked = False
                chkPayments.Checked = False

            Else

            End If
        End If

    End Function
    ''' <summary>
    ''' Acts only when the posted event source equals "btnSaveFilters". The ElseIf chain stops at
    ''' the first hidden flag equal to "True", and only the project performance flag reloads
    ''' anything. Page_Load runs before btnSaveFilters_Click, so this reload uses the posted
    ''' selections before they are saved.
    ''' </summary>
    Function fp_SetFiltersOnCharts()
        If (Request(postEventSourceID) IsNot Nothing) AndAlso (Request(postEventSourceID).Equals("btnSaveFilters")) Then

            If hdnFilters_Invoicing.Value = "True" Then
            ElseIf hdnFilters_Profitability.Value = "True" Then
            ElseIf hdnFilters_AR.Value = "True" Then
            ElseIf hdnFilters_TE.Value = "True" Then
            ElseIf hdnFilters_Hrs.Value = "True" Then
            ElseIf hdnFilters_ProjPerformance.Value = "True" Then
                ' Reloads with the user's stored sort for this grid, falling back to iProfitCash.
                fp_GetProjectsPerformance(lf_GetSortOrder("grid_project_performance", "iProfitCash"))
            End If
        End If
    End Function

    ''' <summary>
    ''' Binds the news list from NewsList.GetNews. It is reached through fp_BuildDashboard after
    ''' Page_Load has picked gc_NewsURL.
    ''' </summary>
    Function fp_ReadNews()
        DL_NewsAndUpdates.DataSource = NewsList.GetNews
        DL_NewsAndUpdates.DataBind()
    End Function

    Private Sub fp_GetDashboardSettings()
        Try

            ' SQL Server divides these integers with no remainder, so the wait grows in steps of
            ' 500 per full 50000 non-null hours values. For example, 120000 values give 2 * 500 =
            ' 1000, and fewer than 50000 give 0.
            hdnWaitTime.Value = gf_ExecuteQueryScalar("select (COUNT(hours)/50000) * 500 FROM time_expense", Session("cnGlobal"))
            ' A non-numeric result, such as an empty value from a failed query, is reset to 0.
            If Not IsNumeric(hdnWaitTime.Value) Then
                hdnWaitTime.Value = 0
            End If




            ' Each home row names one dashboard section, and flag_system 1 means the section is
            ' shown. Sections with no row keep the checked state from markup.
            f_sql = "SELECT home_name,flag_system FROM home WHERE user_id='" & Session("gs_user_id") & "'"
            f_dt = gf_GetDataTable2(Session("cnGlobal"), f_sql)

            If Not f_dt Is Nothing Then
                For i = 0 To f_dt.Rows.Count - 1
                    Dim homeMenu As String = f_dt(i)(0).ToString()
                    ' Names are matched exactly and case-sensitively, including the spellings
                    ' ProjecctPerformance and AccountsRecievable. A row with any other name is
                    ' ignored.
                    If homeMenu = "TimeExpense" Then
                        If f_dt(i)(1) = 1 Then
                            chkTE.Checked = True
                        Else
                            chkTE.Checked = False
                        End If
                    ElseIf homeMenu = "Appointments" Then
                        If f_dt(i)(1) = 1 Then
                            chkAandM.Checked = True
                        Else
                            chkAandM.Checked = False
                        End If
                    ElseIf homeMenu = "ToDo" Then
                        If f_dt(i)(1) = 1 Then
                            chkToDo.Checked = True
                        Else
                            chkToDo.Checked = False
                        End If
                    ElseIf homeMenu = "News" Then
                        If f_dt(i)(1) = 1 Then
                            chkNews.Checked = True
                        Else
                            chkNews.Checked = False
                        End If
                    ElseIf homeMenu = "Contacts" Then
                        If f_dt(i)(1) = 1 Then
                            chkContacts.Checked = True
                        Else
                            chkContacts.Checked = False
                        End If
                    ElseIf homeMenu = "Projects" Then
                        If f_dt(i)(1) = 1 Then
                            chkProjects.Checked = True
                        Else
                            chkProjects.Checked = False
                        End If
                    ElseIf homeMenu = "Invoicing" Then
                        If f_dt(i)(1) = 1 Then
                            chkInvoicing.Checked = True
                        Else
                            chkInvoicing.Checked = False
                        End If
                    ElseIf homeMenu = "Profitability" Then
                        If f_dt(i)(1) = 1 Then
                            chkProfitability.Checked = True
                        Else
                            chkProfitability.Checked = False
                        End If
                    ElseIf homeMenu = "Realization" Then
                        If f_dt(i)(1) = 1 Then
                            chkRealization.Checked = True
                        Else
                            chkRealization.Checked = False
                        End If
                    ElseIf homeMenu = "AccountsRecievable" Then
                        If f_dt(i)(1) = 1 Then
                            chkAR.Checked = True
                        Else
                            chkAR.Checked = False
                        End If
                    ElseIf homeMenu = "TEChart" Then
                        If f_dt(i)(1) = 1 Then
                            chkTEChart.Checked = True
                        Else
                            chkTEChart.Checked = False
                        End If
                    ElseIf homeMenu = "Hours" Then
                        If f_dt(i)(1) = 1 Then
                            chkHours.Checked = True
                        Else
                            chkHours.Checked = False
                        End If
                    ElseIf homeMenu = "ProjecctPerformance" Then
                        If f_dt(i)(1) = 1 Then
                            chkProjectsPerformance.Checked = True
                        Else
                            chkProjectsPerformance.Checked = False
                        End If
                    ElseIf homeMenu = "Connected Users" Then
                        If f_dt(i)(1) = 1 Then
                            chkConnectedUsers.Checked = True
                        Else
                            chkConnectedUsers.Checked = False
                        End If
                    ElseIf homeMenu = "Payments" Then
                        If f_dt(i)(1) = 1 Then
                            chkPayments.Checked = True
                        Else
                            chkPayments.Checked = False
                        End If
                    End If
                Next
            End If

        Catch ex As Exception

        Finally
            ' Finally runs even after a failed query. So the BASIC flavor always ends with
            ' Realization, AR, Contacts and Projects unchecked, whatever the saved rows say.
            f_dt = Nothing

            If gs_ProdFlavorFullName.ToUpper = "BASIC" Then
                chkRealization.Checked = False
                chkAR.Checked = False
                chkContacts.Checked = False
                chkProjects.Checked = False
            End If


        End Try

    End Sub
    ''' <summary>
    ''' Each grid loader receives the user's stored sort through lf_GetSortOrder, with the shown
    ''' expression as fallback. fp_fillChartFilters runs before fp_GetProjectsPerformance, which can
    ''' read the principal and department lists it binds.
    ''' </summary>
    Private Sub fp_BuildDashboard()

        fp_ReadNews()

        fp_GetTimeExpenseSlips(, lf_GetSortOrder("grid_TimeAndExpense_Dashboard", "time_expense_id ASC"))
        fp_GetAppointmentsAndMilestones(, lf_GetSortOrder("grid_Appointments_Dashboard", "E.start_datetime ASC"))
        fp_GetToDoLists(, lf_GetSortOrder("grid_ToDo_Dashboard", "E.event_id ASC"))
        fp_GetContacts(lf_GetSortOrder("grid_Contacts", "contact_name ASC"))
        fp_GetProjects(lf_GetSortOrder("grid_Projects", "P.project_number ASC"))
        fp_fillChartFilters()
        fp_GetProjectsPerformance(lf_GetSortOrder("grid_project_performance", "iProfitCash"))
        fp_GetConnectedUsers(lf_GetSortOrder("grdConnectedUSers", "clc_user_name"))

        If Session("SecDashBoard")(1) IsNot Nothing Then
            If Session("SecDashBoard")(1) <> "0" Then


            End If
        End If

    End Sub
    ''' <summary>
    ''' Binds the four chart filter lists. Each item is rendered with an ID attribute equal to its
    ''' value. One Try covers all four lists, so a failure leaves the later lists unbound. Rebinding
    ''' replaces the items and drops any checked state.
    ''' </summary>
    Protected Sub fp_fillChartFilters()
        Try

            Dim strSQL As String = ""

            ' Department is both text and value, so saved department filters hold department
            ' names.
            strSQL = "SELECT DISTINCT Department From Project where LEN(department)>0 ;"
            chkDepartment.DataSource = mdlData.gf_GetDataTable(Session("cnGlobal"), strSQL, 0, DataRowType.Anyrows, Session("MaximumRecords"), True)
            chkDepartment.DataTextField = "Department"
            chkDepartment.DataValueField = "Department"
            chkDepartment.DataBind()

            For Each Item As ListItem In chkDepartment.Items
                Item.Attributes.Add("ID", Item.Value)

            Next


            ' chkPrincipal lists every active, non-deleted user. The chkPrincipalPP query below
            ' adds principal_flag=1 to narrow it to principals.
            strSQL = "SELECT clc_user_name ,user_id From user_table where  is_active='1' and (is_deleted is null or is_deleted=0) ORDER BY clc_user_name;"
            chkPrincipal.DataSource = mdlData.gf_GetDataTable(Session("cnGlobal"), strSQL, 0, DataRowType.Anyrows, Session("MaximumRecords"), True)
            chkPrincipal.DataTextField = "clc_user_name"
            chkPrincipal.DataValueField = "user_id"
            chkPrincipal.DataBind()

            For Each Item As ListItem In chkPrincipal.Items
                Item.Attributes.Add("ID", Item.Value)

            Next

            strSQL = "SELECT clc_user_name ,user_id From user_table where  is_active='1' and (is_deleted is null or is_deleted=0) and principal_flag=1 ORDER BY clc_user_name;"
            chkPrincipalPP.DataSource = mdlData.gf_GetDataTable(Session("cnGlobal"), strSQL, 0, DataRowType.Anyrows, Session("MaximumRecords"), True)
            chkPrincipalPP.DataTextField = "clc_user_name"
            chkPrincipalPP.DataValueField = "user_id"
            chkPrincipalPP.DataBind()

            For Each Item As ListItem In chkPrincipalPP.Items
                Item.Attributes.Add("ID", Item.Value)

            Next

            ' DISTINCT keeps one entry per leader even when that user leads many projects.
            strSQL = "SELECT DISTINCT project_leader_id, clc_user_name FROM project P INNER JOIN user_table UT ON P.project_leader_id = UT.user_id ORDER BY clc_user_name ;"
            chkLeader.DataSource = mdlData.gf_GetDataTable(Session("cnGlobal"), strSQL, 0, DataRowType.Anyrows, Session("MaximumRecords"), True)
            chkLeader.DataTextField = "clc_user_name"
            chkLeader.DataValueField = "project_leader_id"
            chkLeader.DataBind()

            For Each Item As ListItem In chkLeader.Items
                Item.Attributes.Add("ID", Item.Value)

            Next

        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Page method called from client script with one comma-separated argument: event id, project
    ''' number, project name and project id, in that order. It marks the event done with the same
    ''' event type id that fp_GetToDoLists filters on, then saves it through clsEvents.SaveRecord
    ''' keyed by the event id. Malformed parts make Guid.Parse or CLng throw, and nothing here
    ''' catches them.
    ''' </summary>
    <WebMethod()> Public Shared Sub fp_CompleteTask(ByVal args As String)
        Dim myEvent As New clsEvents
        Dim myCheckListKey As String() = args.Split(",")
        myEvent.flag_progress_done = 1
        myEvent.clc_eventstatus = "Done"
        myEvent.ProjectNumber = myCheckListKey(1)
        myEvent.ProjectName = myCheckListKey(2)
        myEvent.ProjectID = Guid.Parse(myCheckListKey(3))
        myEvent.Event_Type_ID = Guid.Parse("00000002-0000-0000-0000-000000000000")
        ' The save writes every column it holds: the to-do keeps its own name, description, type and date.
        Dim sql As New SQLNative()
        sql.AddParameter("@event_id", SqlDbType.BigInt, CLng(myCheckListKey(0).Trim))
        Dim dtEvent As Data.DataTable = sql.ExecuteSqlDatatable("SELECT name, description, event_type, event_date FROM event WHERE event_id = @event_id")
        ' When no event has that id, the title, description, type and date stay unset on myEvent
        ' before the save.
        If dtEvent.Rows.Count > 0 Then
            Dim row As Data.DataRow = dtEvent.Rows(0)
            If Not IsDBNull(row("name")) Then myEvent.Event_Title = row("name")
            If Not IsDBNull(row("description")) Then myEvent.EventDescription = row("description")
            If Not IsDBNull(row("event_type")) Then myEvent.EventType = row("event_type")
            If Not IsDBNull(row("event_date")) Then myEvent.EventDate = row("event_date")
        End If
        Dim ls_Check As Boolean = myEvent.SaveRecord(myCheckListKey(0).Trim, "")
    End Sub
    ''' <summary>
    ''' Applies one look to a chart: pastel palette, gradient background, border, a translucent 3D
    ''' chart area and dashed horizontal grid lines. ChartAreas(0) must exist. Without it the
    ''' indexer throws, and the empty Catch keeps only the settings made before that point.
    ''' </summary>
    Public Sub ApplyChartStyle(ByRef sender As Chart)
        Try
            ' Set palette.
            sender.Palette = ChartColorPalette.BrightPastel

            ' Set gradient style.
            sender.BackSecondaryColor = System.Drawing.Color.White
            sender.BackGradientStyle = GradientStyle.TopBottom

            ' Set border color.
            sender.BorderlineWidth = 2
            sender.BorderlineColor = System.Drawing.Color.FromArgb(26, 59, 105)

            ' Set color.
            With sender.ChartAreas(0)
                ' The first FromArgb argument is alpha. 64 of 255 is about 25% opacity, so the
                ' area tint, border and axis line let the gradient behind them show through.
                .BackColor = System.Drawing.Color.FromArgb(64, 165, 191, 228)
                .BorderColor = System.Drawing.Color.FromArgb(64, 64, 64, 64)
                .BorderDashStyle = ChartDashStyle.Solid
                .BackSecondaryColor = System.Drawing.Color.White
                .ShadowColor = System.Drawing.Color.Transparent
                .BackGradientStyle = GradientStyle.TopBottom

                ' Enable 3D.
                .Area3DStyle.Rotation = 10
                .Area3DStyle.Perspective = 10
                .Area3DStyle.Inclination = 15
                .Area3DStyle.IsRightAngleAxes = False
                .Area3DStyle.WallWidth = 0
                .Area3DStyle.IsClustered = False
                ' Rotation 10, perspective 10 and inclination 15 give a slight tilt. WallWidth 0
                ' draws the 3D walls with no thickness.
                .Area3DStyle.Enable3D = True

                ' Set grid color.
                .AxisY.LineColor = System.Drawing.Color.FromArgb(64, 64, 64, 64)
                .AxisX.MajorGrid.LineColor = System.Drawing.Color.Transparent
                .AxisY.MajorGrid.LineColor = System.Drawing.Color.FromArgb(64, 64, 64, 255)
                .AxisY.MajorGrid.LineDashStyle = ChartDashStyle.Dash
            End With
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Loads the user's slips for one day. On normal loads the day comes from the saved DASH_TEDate
    ''' setting, or the client date if none is saved. When isTextChange is True it comes from the
    ''' typed text. A typed value that is not a date leaves tempDate at Date's default value, and
    ''' that value then filters the query.
    ''' </summary>
    Private Function fp_GetTimeExpenseSlips(Optional ByVal isTextChange As Boolean = False, Optional ByVal orderBy As String = "time_expense_id ASC")
        Dim sqlString As String
        Dim dt As New DataTable
        Dim pm_datestr As String
        Dim tempDate As Date
        pm_datestr = gf_GetSettings(Session("gs_user_id"), "DASH_TEDate", "", "String")
        If Not isTextChange Then

            If pm_datestr = "" Then
                txt_TEDate.Text = Session("ClientDate").Date
                tempDate = FormatDateTime(Session("ClientDate").Date, DateFormat.ShortDate)

            Else
                txt_TEDate.Text = pm_datestr
                tempDate = FormatDateTime(CDate(pm_datestr), DateFormat.ShortDate)

            End If


        Else
            If IsDate(txt_TEDate.Text.Trim) Then
                tempDate = FormatDateTime(CDate(txt_TEDate.Text), DateFormat.ShortDate)

            End If

        End If


        ' Display reformatting happens after tempDate is fixed, so the query never depends on this
        ' text.
        If IsDate(txt_TEDate.Text.Trim) Then
            If AODateFormat.Value = "MM/DD/YYYY" Then
                txt_TEDate.Text = String.Format("{0:ddd, MMM dd,yyyy}", CDate(txt_TEDate.Text))
            Else
                txt_TEDate.Text = String.Format("{0:ddd, dd MMM,yyyy}", CDate(txt_TEDate.Text))

            End If

        End If

        Try
            ' The CASE expressions blank hours for slip_type_id 2 and the total for slip_type_id
            ' 1. Each sum below therefore adds only values its slip type keeps.
            sqlString = "SELECT TE.time_expense_id, P.project_number,P.project_name,(CASE WHEN TE.slip_type_id=2 THEN  NULL ELSE  TE.hours END) as hours,(CASE WHEN TE.slip_type_id=1 THEN  NULL ELSE  TE.total END) AS total_with_tax " &
                        "FROM time_expense TE INNER JOIN Project P ON P.project_id=TE.project_id " &
                        "WHERE TE.ol_client_id =" & HttpContext.Current.Session("gs_ol_client") &
                        " AND TE.user_id= '" & HttpContext.Current.Session("gs_user_id").ToString &
                        "' AND TE.slip_date='" & tempDate & "' "
            ' The unsorted SQL is kept in session with the id column aliased as ID, for the shared
            ' sortGrid, which appends its own ORDER BY. The Replace only works while the SELECT
            ' begins with this exact text.
            Session("grid_TimeAndExpense_Dashboard_SQL") = sqlString.Replace("SELECT TE.time_expense_id", "SELECT TE.time_expense_id as ID")

            sqlString &= " ORDER BY " & orderBy
            dt = TypeHelper.gf_GetDataTable(sqlString)
            grid_TimeAndExpense_Dashboard.DataSource = Nothing
            If Not dt Is Nothing Then
                grid_TimeAndExpense_Dashboard.DataSource = dt
                grid_TimeAndExpense_Dashboard.DataBind()

                ' Totals are written only when rows exist. txt_TEDate_TextChanged resets both
                ' labels to 0 first, so an empty day shows zero.
                If dt.Rows.Count > 0 Then
                    ' Compute returns DBNull when every hours value is NULL. Appending "" turns
                    ' that into an empty string, and Val gives 0, so the label shows zero with two
                    ' decimals.
                    lblTotalHrs.Text = FormatNumber(Val(dt.Compute("SUM(hours)", "") & ""), 2)
                    lblTotalExp.Text = AOCulture.gf_ApplyCurrencyFormat(dt.Compute("SUM(total_with_tax)", ""), 2)
                    divInfoTE.Style.Add("display", "none")
                Else
                    divInfoTE.Style.Add("display", "block")
                End If
            End If

            ' Records the order actually used, in the hidden field that every loader appends to.
            hndGrdSortExp.Value += ",grid_TimeAndExpense_Dashboard:" & orderBy
        Catch ex As Exception

        Finally

        End Try
    End Function
    Private Function fp_GetToDoLists(Optional ByVal isTextChange As Boolean = False, Optional ByVal orderBy As String = "E.event_id ASC")
        Dim dt As New DataTable
        Dim leadTime As String
        Dim dueDate As Date
        Dim tempDate As Date
        ' On normal loads the to-do date is always the client date. Unlike the T&E and appointment
        ' sections, no saved setting is read.
        If Not isTextChange Then
            txt_TodoDate.Text = FormatDateTime(Session("ClientDate").Date, DateFormat.ShortDate)
        End If

        Try
            leadTime = gf_ExecuteQueryScalar("SELECT todo_look_ahead From [user_table] WHERE user_id='" & Session("gs_user_id").ToString & "'", Session("cnGlobal"))
            If leadTime = "" Then
                leadTime = 7
            End If
            ' The textbox text is converted implicitly. Text that is not a date throws here, and
            ' the Catch leaves the grid as it was.
            tempDate = txt_TodoDate.Text
            ' Example: a textbox date D with look-ahead 7 keeps open to-dos dated up to D plus 7
            ' days. There is no lower bound, so overdue items stay listed.
            dueDate = AOCulture.gf_ConvertToSystemDate(tempDate.AddDays(leadTime))
            ' Open means flag_progress_done is 0 or NULL. The user must be an attendee, and the
            ' event must carry the to-do type id that fp_CompleteTask also sets.
            f_sql = "SELECT DISTINCT(E.event_id), p.project_number, p.project_name, E.name,E.project_id FROM event E INNER JOIN event_attendee EA ON E.event_id = EA.event_id LEFT OUTER JOIN project p ON E.project_id = p.project_id WHERE E.ol_client_id = " & Session("gs_ol_client") & " AND EA.user_id = '" & Session("gs_user_id").ToString & "' AND E.event_type_id = '00000002-0000-0000-0000-000000000000' AND   (E.flag_progress_done = 0 OR (E.flag_progress_done IS NULL OR E.flag_progress_done = 0)) AND E.event_date <= '" & dueDate.Date & "'"
            ' The search text omits the leading S but still matches inside SELECT. The stored SQL
            ' therefore reads SELECT DISTINCT(E.event_id) as ID.
            Session("grid_ToDo_Dashboard_SQL") = f_sql.Replace("ELECT DISTINCT(E.event_id)", "ELECT DISTINCT(E.event_id) as ID")
            f_sql = f_sql & "  ORDER BY  " & orderBy
            grid_ToDo_Dashboard.DataSource = Nothing
            dt = mdlData.gf_GetDataTable(Session("cnGlobal"), f_sql, grid_ToDo_Dashboard.PageIndex, DataRowType.Anyrows, Session("MaximumRecords"), True)
            grid_ToDo_Dashboard.DataSource = dt
            grid_ToDo_Dashboard.DataBind()

            ' GridView.Rows holds only the rows rendered on the current page. With paging, this
            ' counts the page, not every row in dt.
            lblTotalsToDoDisplay.Text = grid_ToDo_Dashboard.Rows.Count & " To Do(s)"

            If dt.Rows.Count > 0 Then
                divInfoToDo.Style.Add("display", "none")
            Else
                divInfoToDo.Style.Add("display", "block")
            End If
            hndGrdSortExp.Value += ",grid_ToDo_Dashboard:" & orderBy
        Catch ex As Exception
        Finally
            dt = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Uses the same date handling as fp_GetTimeExpenseSlips, driven by the DASH_MilestoneDate
    ''' setting and txt_AandM. A typed non-date again leaves tempDate at Date's default value.
    ''' </summary>
    Private Function fp_GetAppointmentsAndMilestones(Optional ByVal isTextChange As Boolean = False, Optional ByVal orderBy As String = "E.start_datetime ASC")
        Dim dt As New DataTable
        Dim pm_datestr As String
        Dim tempDate As Date
        Dim ol_contact As String
        pm_datestr = gf_GetSettings(Session("gs_user_id"), "DASH_MilestoneDate", "", "String")

        If Not isTextChange Then
            If pm_datestr = "" Then
                txt_AandM.Text = Session("ClientDate").Date
                tempDate = FormatDateTime(Session("ClientDate").Date, DateFormat.ShortDate)

            Else
                txt_AandM.Text = pm_datestr
                tempDate = FormatDateTime(CDate(pm_datestr), DateFormat.ShortDate)

            End If
        Else
            If IsDate(txt_AandM.Text.Trim) Then
                tempDate = FormatDateTime(CDate(txt_AandM.Text), DateFormat.ShortDate)

            End If
        End If

        If IsDate(txt_AandM.Text.Trim) Then
            If AODateFormat.Value = "MM/DD/YYYY" Then
                txt_AandM.Text = String.Format("{0:ddd, MMM dd,yyyy}", CDate(txt_AandM.Text))
            Else
                txt_AandM.Text = String.Format("{0:ddd, dd MMM,yyyy}", CDate(txt_AandM.Text))

            End If

        End If
        Try

            ' The user's own contact id also counts events attended through their contact record.
            ' Appending "" turns a missing contact into an empty string.
            ol_contact = gf_ExecuteQueryScalar("SELECT Contact_ID FROM Contact WHERE User_id='" & Session("gs_user_id").ToString & "'", Session("cnGlobal")) & ""

            f_sql = "SELECT DISTINCT(E.event_id), E.start_datetime, p.project_number, p.project_name, E.name FROM [event] E INNER JOIN event_attendee EA  ON E.event_id = EA.event_id"
            f_sql &= " LEFT OUTER JOIN project p ON E.project_id = p.project_id WHERE "
            ' For the event type id tested here, events tied to a project whose status is not
            ' ACTIVE are dropped. Events with no project have a NULL status, so the comparison is
            ' not true and the CASE falls to 1. Those events are kept.
            f_sql &= " (case when event_type_id='00000001-0000-0000-0000-000000000000' and upper(p.status)<>'ACTIVE' then 0 else 1 end)=1 and "
            f_sql += " E.ol_client_id = " & Session("gs_ol_client") & " AND (EA.Contact_ID='" & ol_contact & "' OR EA.user_id  = '" & Session("gs_user_id").ToString & "')"
            ' DATEADD(D, 0, DATEDIFF(D, 0, start_datetime)) strips the time of day. Every event
            ' starting on the chosen day matches, whatever its start time.
            f_sql = f_sql & " AND ((E.event_type_id = '00000003-0000-0000-0000-000000000000' OR E.event_type_id = '00000001-0000-0000-0000-000000000000') " &
                " AND ( DATEADD(D, 0, DATEDIFF(D, 0, start_datetime)) = '" & tempDate & "')) "

            Session("grid_Appointments_Dashboard_SQL") = f_sql.Replace("SELECT DISTINCT(E.event_id)", "SELECT DISTINCT(E.event_id) as ID")
            f_sql = f_sql & " ORDER BY " & orderBy
            grid_Appointments_Dashboard.DataSource = Nothing
            dt = gf_GetDataTable2(Session("cnGlobal"), f_sql)
            grid_Appointments_Dashboard.DataSource = dt
            grid_Appointments_Dashboard.DataBind()
            ' Counts rendered grid rows, so with paging it is the current page's count.
            lblTotalEventsDisplay.Text = grid_Appointments_Dashboard.Rows.Count & " Events"


            If dt.Rows.Count > 0 Then
                divInfoAppointments.Style.Add("display", "none")
            Else
                divInfoAppointments.Style.Add("display", "block")
            End If
            hndGrdSortExp.Value += ",grid_Appointments_Dashboard:" & orderBy
        Catch ex As Exception
        Finally

            dt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists contacts linked to the user through user_contact. DISTINCT stops a contact linked more
    ''' than once from repeating.
    ''' </summary>
    Private Sub fp_GetContacts(Optional ByVal orderBy As String = "contact_name ASC")
        Dim dt As New DataTable
        Try

            f_sql = "SELECT DISTINCT contact.contact_id, contact.contact_name,contact.company_name FROM contact INNER JOIN user_contact ON contact.contact_id= user_contact.contact_id WHERE  user_contact.user_id='" & Session("gs_user_id") & "'"
            System.Web.HttpContext.Current.Session("grid_Contacts_SQL") = f_sql.Replace("SELECT DISTINCT contact.contact_id", "SELECT DISTINCT contact.contact_id as ID")

            f_sql = f_sql & " ORDER BY " & orderBy
            grid_Contacts.DataSource = Nothing
            dt = mdlData.gf_GetDataTable(Session("cnGlobal"), f_sql, grid_Contacts.PageIndex, DataRowType.Anyrows, Session("MaximumRecords"), True)

            grid_Contacts.DataSource = dt
            grid_Contacts.DataBind()
            If dt.Rows.Count > 0 Then
                divInfoContacts.Style.Add("display", "none")
            Else
                divInfoContacts.Style.Add("display", "block")
            End If
            hndGrdSortExp.Value += ",grid_Contacts:" & orderBy
        Catch ex As Exception
        Finally
            dt = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Lists active projects where the user is an active project member. The session copy aliases
    ''' project_id as ID for the shared sortGrid.
    ''' </summary>
    Private Sub fp_GetProjects(Optional ByVal orderBy As String = "P.project_number ASC")
        Dim dt As New DataTable
        Try

            f_sql = "SELECT P.project_id,P.project_number, P.project_name,v.description" &
                                    " FROM Project P" &
                                    " LEFT JOIN value_lists_values V on P.project_type_id=V.vl_values_id" &
                                    " INNER JOIN project_member PM" &
                                    " ON PM.project_id = P.project_id" &
                                    " WHERE " &
                                    "	PM.user_id = '" & Session("gs_user_id") & "' AND " &
                                    "PM.ol_client_id = 1 AND " &
                                    "PM.flag_active =1 AND " &
                                    "P.status = 'Active'"


            Session("grid_Projects_SQL") = f_sql.Replace("SELECT P.project_id", "SELECT P.project_id as ID")
            f_sql = f_sql & "order By " & orderBy

            grid_Projects.DataSource = Nothing
            dt = mdlData.gf_GetDataTable(Session("cnGlobal"), f_sql, grid_Projects.PageIndex, DataRowType.Anyrows, Session("MaximumRecords"), True)

            grid_Projects.DataSource = dt
            grid_Projects.DataBind()
            hndGrdSortExp.Value += ",grid_Projects:" & orderBy
            If dt.Rows.Count > 0 Then
                divInfoProjects.Style.Add("display", "none")
            Else
                divInfoProjects.Style.Add("display", "block")
            End If
        Catch ex As Exception
        Finally
            dt = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Builds the cash profitability grid only for the ENTERPRISE flavor. It also requires the
    ''' Projects quick view right. Without that right, the checkbox gets a click handler that shows
    ''' a message and cancels, and it is left unchecked.
    ''' </summary>
    Private Sub fp_GetProjectsPerformance(Optional ByVal orderBy As String = "iProfitCash")
        If Not gs_ProdFlavorFullName.ToUpper = "ENTERPRISE" Then
            Exit Sub
        End If
        If Not (LorleNia.Security.gf_GetOneSecurity(SecModules.Projects, "access_general_quickview")) Then
            chkProjectsPerformance.Attributes.Add("onclick", "javascript: ShowSecurityMessage('Access General Tab / Quick View','Project'); return false;")
            chkProjectsPerformance.Checked = False
            Exit Sub
        End If

        If Not Page.IsPostBack Then
        End If

        Dim dt As New DataTable
        Try

            ' For each project, ld_taxamount sums both invoice tax columns. iTotalCost sums
            ' cost_rate * hours over time_expense rows whose completion_image lacks INCOMPLETE.
            ' iNetAmountCash adds payments, overpayments and retainers paid from retainer that are
            ' not retainer refunds, and subtracts refunds. iProfitCash = cash - cost - tax;
            ' iPctProfitCash = 1 - cost/(cash - tax), and 0 when cash is 0. Example: cash 10000,
            ' tax 1000 and cost 6000 give profit 3000 and 1 - 6000/9000 = 0.333.
            f_sql = "Select  * from (  select p.project_id, " &
               " p.project_name,isnull(a.ld_taxamount,0) as ld_taxamount,isnull(b.iTotalCost,0)as iTotalCost,isnull(c.iNetAmountCash,0) as iNetAmountCash ," &
               "(isnull(c.iNetAmountCash,0)-isnull(b.iTotalCost,0)-isnull(a.ld_taxamount,0))as iProfitCash , " &
               "(((case when isnull(c.iNetAmountCash,0)=0 then 1 else isnull(b.iTotalCost,0) / ( isnull(c.iNetAmountCash,0) - isnull(a.ld_taxamount,0))  end)-1)*-1) as" &
               " iPctProfitCash from project p   " &
               "          Left Join (SELECT project_id as projectID, SUM(ISNULL(tax_amount1, 0))+ SUM(ISNULL(tax_amount2, 0)) As ld_taxamount from invoice " &
               " group by project_id)  a  on p.project_id=a.projectID " &
               "            Left Join  (SELECT project_id as projectID, SUM(ISNULL(ISNULL(cost_rate, 0) * ISNULL(hours, 0), 0)) as iTotalCost from " &
               "time_expense where completion_image not like '%INCOMPLETE%' group by project_id ) b on p.project_id=b.projectID  " &
               "          Left Join (SELECT T.project_id as projectID,SUM (ROUND( CASE " &
               "WHEN T.trans_type = 'Payment' THEN T.amount " &
               "WHEN T.trans_type = 'Overpayment' THEN T.amount " &
               "WHEN T.trans_type = 'Refund' THEN T.amount * -1 " &
               "WHEN T.trans_type = 'Retainer' AND T1.flag_payment_from_retainer = 1  " &
               "AND (t.flag_retainer_refund IS NULL OR t.flag_retainer_refund = 0) THEN T.amount " &
               "ELSE NULL " &
               "END ,2)) AS iNetAmountCash " &
               "FROM  [transaction_items] T LEFT JOIN [transaction_table] t1 ON t.trans_id = t1.trans_id " &
               "WHERE   T.ol_client_id = 1 group by t.project_id " &
               ") c " &
               "on p.project_id=c.projectID INNERJOIN WHERECLAUSE P.status = 'Active' AND ISNULL(flag_billable,0) = 1) t "
            ' AndAlso binds tighter than OrElse. Filters apply when the postback came from
            ' btnSaveFilters, or whenever the DashBoard_HasFiltersSaved view state value is true.
            If (Request(postEventSourceID) IsNot Nothing) AndAlso (Request(postEventSourceID).Equals("btnSaveFilters")) OrElse (ViewState("DashBoard_HasFiltersSaved")) Then
                'Filter the charts with the Selected Filters in the Defaults page
                If Not chkPrincipalPP.SelectedItem Is Nothing Then
                    Dim principals As String = ""

                    For Each Item As Object In chkPrincipalPP.Items
                        If Item.Selected Then
                            If principals = "" Then
                                principals += "'" & Item.Value.Replace("'", "''") & "'"
                            Else
                                principals += ",'" & Item.Value.Replace("'", "''") & "'"
                            End If

                        End If

                    Next

                    ' Each filter replaces the WHERECLAUSE marker with itself preceded by a fresh
                    ' marker, so conditions stack. With principals 'a','b' and then department
                    ' 'X', the text reads WHERECLAUSE P.department IN('X' ) AND P.principle_id
                    ' IN('a','b' ) AND P.status... before the marker becomes WHERE. Single quotes
                    ' inside values are doubled.
                    f_sql = f_sql.Replace("WHERECLAUSE", " WHERECLAUSE P.principle_id  IN(" & principals & " ) AND")
                End If
                If Not chkDepartment.SelectedItem Is Nothing Then
                    Dim Departments As String = ""

                    For Each Item As Object In chkDepartment.Items
                        If Item.Selected Then
                            If Departments = "" Then
                                ' Departments are matched by item text. fp_fillChartFilters binds
                                ' the same column as both text and value.
                                Departments += "'" & Item.text.Replace("'", "''") & "'"
                            Else
                                Departments += ",'" & Item.text.Replace("'", "''") & "'"
                            End If

                        End If

                    Next

                    f_sql = f_sql.Replace("WHERECLAUSE", " WHERECLAUSE P.department  IN(" & Departments & " ) AND")
                End If
                If chkActiveProjects.Checked Then
                    ' Keeps only projects on which the session user is a project member. Without
                    ' this join, the INNERJOIN marker is replaced by a space below.
                    f_sql = f_sql.Replace("INNERJOIN", " INNER JOIN PROJECT_MEMBER PM ON PM.user_ID='" & Session("gs_user_id") & "' AND PM.Project_ID=P.Project_ID ")
                End If


            Else
            End If

            ' Both markers are resolved here in every path, so the query is complete whether or
            ' not any filter ran.
            f_sql = f_sql.Replace("WHERECLAUSE", "WHERE")
            f_sql = f_sql.Replace("INNERJOIN", " ")

            ' The Replace needs the exact two-space "Select  * from" prefix. The outer wrapper
            ' lets ORDER BY, here and in sortGrid, name computed columns such as iProfitCash.
            Session("grid_project_performance_SQL") = f_sql.Replace("Select  * from", "Select  project_id as ID from")
            f_sql = f_sql & "order By " & orderBy
            grid_project_performance.DataSource = Nothing
            dt = mdlData.gf_GetDataTable(Session("cnGlobal"), f_sql, grid_Projects.PageIndex, DataRowType.Anyrows, Session("MaximumRecords"), True)
            grid_project_performance.DataSource = dt
            grid_project_performance.DataBind()
            hndGrdSortExp.Value += ",grid_project_performance:" & orderBy

            If dt.Rows.Count > 0 Then
                divInfoProjects.Style.Add("display", "none")
            Else
                divInfoProjects.Style.Add("display", "block")
            End If
        Catch ex As Exception
        Finally
            dt = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Lists aousers rows joined to user names. Its sort SQL is a fixed string stored after the
    ''' query, so it is written only when the load succeeds.
    ''' </summary>
    Private Sub fp_GetConnectedUsers(Optional ByVal orderBy As String = "clc_user_name")
        Dim dt As Data.DataTable = New Data.DataTable
        Try

            f_sql = "SELECT aouser_id, misc1, misc2, logintime, clc_user_name FROM aousers AOU INNER JOIN user_table UT ON AOU.user_id = UT.user_id "


            f_sql = f_sql & "order By " & orderBy
            grdConnectedUsers.DataSource = Nothing
            dt = mdlData.gf_GetDataTable(Session("cnGlobal"), f_sql, grdConnectedUsers.PageIndex, DataRowType.Anyrows, Session("MaximumRecords"), True)
            grdConnectedUsers.DataSource = dt
            grdConnectedUsers.DataBind()
            hndGrdSortExp.Value += ",grdConnectedUsers:" & orderBy

            Session("grdConnectedUsers_SQL") = "Select  aouser_id as ID FROM aousers AOU INNER JOIN user_table UT ON AOU.user_id = UT.user_id"

        Catch ex As Exception
        Finally
            dt = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Cell 0 must hold the slip id, because it goes into the edit link on cell 1. The name in cell
    ''' 2 keeps its full text as tooltip before being cut to 26 characters.
    ''' </summary>
    Private Sub grid_TimeAndExpense_Dashboard_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles grid_TimeAndExpense_Dashboard.RowDataBound


        If e.Row.RowType = DataControlRowType.DataRow Then

            e.Row.Cells(1).Attributes.Add("onclick", "javascript:window.location.href='../TimeExpense/TimeAndExpense.aspx?Page=Time&destinationpage=TeDetail&id=" & e.Row.Cells(0).Text & "' ")
            e.Row.Cells(1).Attributes.Add("onMouseOver", "this.style.cursor='pointer'")
            e.Row.Cells(1).ToolTip = "Edit Slip Details"
            e.Row.Cells(2).ToolTip = e.Row.Cells(2).Text
            e.Row.Cells(2).Text = TypeHelper.TruncateString(e.Row.Cells(2).Text, 26, True)

            ' Non-numeric hours, including the &nbsp; rendered for a NULL, are left as they are.
            If IsNumeric(e.Row.Cells(3).Text) Then
                e.Row.Cells(3).Text = FormatNumber(e.Row.Cells(3).Text, 2)
            End If
            ' GridView renders empty and NULL cells as &nbsp;. Stripping it lets rows whose total
            ' is NULL skip currency formatting.
            Dim valstr As String = e.Row.Cells(4).Text.Replace("&nbsp;", "")

            If Not (valstr = "") Then

                e.Row.Cells(4).Text = AOCulture.gf_ApplyCurrencyFormat(FormatNumber(valstr, 2), 2)
            End If

        Else

        End If

    End Sub

    Private Sub grid_ToDo_Dashboard_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles grid_ToDo_Dashboard.RowDataBound
        If e.Row.RowType = DataControlRowType.DataRow Then
            ' CompleteToDo receives cells 0, 1, 2 and 4 as quoted strings. Cell 2 is read before
            ' it is truncated below, so the call carries the full text.
            CType(e.Row.FindControl("chk_Status"), CheckBox).Attributes.Add("onclick", "javascript: return CompleteToDo(this,'" & e.Row.Cells(0).Text & "','" & e.Row.Cells(1).Text & "','" & e.Row.Cells(2).Text & "','" & e.Row.Cells(4).Text & "');")

            ' Cell 0 supplies the event id for the calendar detail link.
            e.Row.Cells(2).Attributes.Add("onclick", "javascript:window.location.href='../Cal/CalendarDetailView.aspx?SelectedTab=EventDetails&pEventID=" & e.Row.Cells(0).Text & "&page=Calendar' ")
            e.Row.Cells(2).Attributes.Add("onMouseOver", "this.style.cursor='pointer'")
            e.Row.Cells(2).ToolTip = "Edit To Do's"
            e.Row.Cells(2).Text = TypeHelper.TruncateString(e.Row.Cells(2).Text, 25, True)
            ' Each tooltip is set before truncation, so hovering shows the full text.
            e.Row.Cells(3).ToolTip = e.Row.Cells(3).Text
            e.Row.Cells(3).Text = TypeHelper.TruncateString(e.Row.Cells(3).Text, 30, True)

        Else
        End If
    End Sub
    Private Sub grid_Appointments_Dashboard_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles grid_Appointments_Dashboard.RowDataBound
        If e.Row.RowType = DataControlRowType.DataRow Then

            ' Cell 0 supplies the event id. Tooltips on cells 3 and 4 are taken before truncation
            ' so hovering shows the full text.
            e.Row.Cells(2).Attributes.Add("onclick", "javascript:window.location.href='../Cal/CalendarDetailView.aspx?SelectedTab=EventDetails&pEventID=" & e.Row.Cells(0).Text & "&page=Calendar '")
            e.Row.Cells(2).Attributes.Add("onMouseOver", "this.style.cursor='pointer'")
            e.Row.Cells(2).ToolTip = "Edit Appointments / Milestones "
            e.Row.Cells(2).Text = TypeHelper.TruncateString(e.Row.Cells(2).Text, 22, True)
            e.Row.Cells(3).ToolTip = e.Row.Cells(3).Text
            e.Row.Cells(3).Text = TypeHelper.TruncateString(e.Row.Cells(3).Text, 20, True)
            e.Row.Cells(4).ToolTip = e.Row.Cells(4).Text
            e.Row.Cells(4).Text = TypeHelper.TruncateString(e.Row.Cells(4).Text, 21, True)

        Else

        End If
    End Sub
    Private Sub grid_Contacts_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles grid_Contacts.RowDataBound


        If e.Row.RowType = DataControlRowType.DataRow Then

            ' Cell 0 must hold the contact id for the edit link. The name is cut to 27 characters
            ' after the link is built.
            e.Row.Cells(1).Attributes.Add("onclick", "javascript:window.location.href='../Contact/ContactEdit.aspx?Page=Contact&ContactId=" & e.Row.Cells(0).Text & "' ")
            e.Row.Cells(1).Attributes.Add("onMouseOver", "this.style.cursor='pointer'")
            e.Row.Cells(1).ToolTip = "Edit Contact"
            e.Row.Cells(1).Text = TypeHelper.TruncateString(e.Row.Cells(1).Text, 27, True)
            e.Row.Cells(2).ToolTip = e.Row.Cells(2).Text
            e.Row.Cells(2).Text = TypeHelper.TruncateString(e.Row.Cells(2).Text, 34, True)

        Else

        End If
    End Sub

    Private Sub grid_Projects_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles grid_Projects.RowDataBound
        If e.Row.RowType = DataControlRowType.DataRow Then
            ' Cell 1's link is built before cell 1 is cut to 15 characters, so it carries the full
            ' project number and name.
            e.Row.Cells(1).Attributes.Add("onclick", "javascript:window.location.href='../Project/ProjectDetailView.aspx?pid=" & e.Row.Cells(0).Text & "&pnum= " & e.Row.Cells(1).Text & "&pname= " & e.Row.Cells(2).Text & "&page=Project'")
            e.Row.Cells(1).Attributes.Add("onMouseOver", "this.style.cursor='pointer'")
            e.Row.Cells(1).ToolTip = "Edit Project"
            e.Row.Cells(1).Text = TypeHelper.TruncateString(e.Row.Cells(1).Text, 15, True)

            e.Row.Cells(2).Attributes.Add("onclick", "javascript:window.location.href='../Project/ProjectDetailView.aspx?pid=" & e.Row.Cells(0).Text & "&pnum= " & e.Row.Cells(1).Text & "&pname= " & e.Row.Cells(2).Text & "&page=Project'")
            e.Row.Cells(2).Attributes.Add("onMouseOver", "this.style.cursor='pointer'")
            e.Row.Cells(2).ToolTip = e.Row.Cells(2).Text
            e.Row.Cells(2).Text = TypeHelper.TruncateString(e.Row.Cells(2).Text, 28, True)
            e.Row.Cells(3).ToolTip = e.Row.Cells(3).Text
            e.Row.Cells(3).Text = TypeHelper.TruncateString(e.Row.Cells(3).Text, 12, True)
        Else

        End If
    End Sub

    ''' <summary>
    ''' Resets both totals first, because fp_GetTimeExpenseSlips writes them only when rows exist.
    ''' Text that is not a date is replaced by the client date. The chosen day is saved as
    ''' DASH_TEDate, so the next first load reopens it.
    ''' </summary>
    Private Sub txt_TEDate_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt_TEDate.TextChanged
        Try

            lblTotalExp.Text = 0
            lblTotalHrs.Text = 0
            If Not (IsDate(txt_TEDate.Text)) Then
                txt_TEDate.Text = Session("ClientDate").Date.ToString
            End If

            gf_WriteSettings(Session("gs_user_id").ToString, "DASH_TEDate", FormatDateTime(CDate(txt_TEDate.Text), DateFormat.ShortDate))
            fp_GetTimeExpenseSlips(True)


        Catch ex As System.Exception

        End Try
    End Sub

    Private Sub txt_TodoDate_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt_TodoDate.TextChanged
        ' The date is neither saved nor validated here. fp_GetToDoLists handles non-date text by
        ' failing inside its own Try.
        fp_GetToDoLists(True)
    End Sub

    Private Sub txt_AandM_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt_AandM.TextChanged
        Try
            ' Text that is not a date is replaced by the client date, then saved as
            ' DASH_MilestoneDate before the reload.
            If Not (IsDate(txt_AandM.Text)) Then
                txt_AandM.Text = Session("ClientDate").Date.ToString
            End If
            gf_WriteSettings(Session("gs_user_id").ToString, "DASH_MilestoneDate", FormatDateTime(CDate(txt_AandM.Text), DateFormat.ShortDate))
            fp_GetAppointmentsAndMilestones(True)

        Catch ex As System.Exception

        End Try
    End Sub

    ''' <summary>
    ''' Builds one ChartFilters record from the dialog controls and saves it for the current user
    ''' and chart. Guid.Parse throws on a chart id that is not a Guid. In that case the Catch skips
    ''' the save, and the lists are still rebound.
    ''' </summary>
    Private Sub btnSaveFilters_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSaveFilters.Click
        Dim dept As String
        Dim employeelist As String

        Try

            Dim chartFilter As New ChartFilters
            chartFilter.chart_filter_id = System.Guid.NewGuid()
            chartFilter.user_id = System.Guid.Parse(Session("gs_user_id").ToString)
            chartFilter.chart_id = System.Guid.Parse(hdn_charId.Value)

            ' Choosing -None- in the range drop-down stores no dates, even if the From and To
            ' boxes hold values.
            If Not (ChartsDateRange.FromDate.ToString = "") AndAlso Not (ChartsDateRange.ddRange = "-None-") Then
                chartFilter.datefrom = AOCulture.gf_ConvertToSystemDate(ChartsDateRange.FromDate)
            Else
                chartFilter.datefrom = Nothing
            End If
            If Not (ChartsDateRange.ToDate.ToString = "") AndAlso Not (ChartsDateRange.ddRange = "-None-") Then
                chartFilter.dateto = AOCulture.gf_ConvertToSystemDate(ChartsDateRange.ToDate)
            Else
                chartFilter.dateto = Nothing
            End If
            chartFilter.filterRange = ChartsDateRange.ddRange

            ' get the select principal values and save it in chart filters
            employeelist = ""
            If hdn_charId.Value.ToUpper = "00000000-0000-0000-0000-000000000000" Or hdn_charId.Value.ToUpper = "DE8315BC-5331-4B88-BAF3-D5A51A4C8D3D" _
            Or hdn_charId.Value.ToUpper = "969EA518-5D3C-4FC1-AAF7-629D435A1206" Or hdn_charId.Value.ToUpper = "3B3B98B5-875A-40C0-8699-CFB5E29BA0A7" Then ' for PP , chart-User Report and Chart User Defined 
                ' Selected user ids are joined with commas: two selected ids give "id1,id2", and
                ' none gives "".
                For iPrincipal = 0 To chkPrincipalPP.Items.Count - 1
                    If chkPrincipalPP.Items(iPrincipal).Selected Then
                        If employeelist = "" Then
                            employeelist = chkPrincipalPP.Items(iPrincipal).Value
                        Else
                            employeelist = employeelist & "," & chkPrincipalPP.Items(iPrincipal).Value
                        End If
                    End If
                Next
            Else
                ' All other charts take principals from the full active-user list.
                For iPrincipal = 0 To chkPrincipal.Items.Count - 1
                    If chkPrincipal.Items(iPrincipal).Selected Then
                        If employeelist = "" Then
                            employeelist = chkPrincipal.Items(iPrincipal).Value
                        Else
                            employeelist = employeelist & "," & chkPrincipal.Items(iPrincipal).Value
                        End If
                    End If
                Next
            End If
            If Not (employeelist = "") Then
                chartFilter.employee = employeelist
            Else
                chartFilter.employee = ""
            End If
            chartFilter.formName = "Dashboard"
            dept = ""

            ' Departments are stored by value, which is the department name.
            For iDepartment = 0 To chkDepartment.Items.Count - 1
                If chkDepartment.Items(iDepartment).Selected Then
                    If dept = "" Then
                        dept = chkDepartment.Items(iDepartment).Value
                    Else
                        dept = dept & "," & chkDepartment.Items(iDepartment).Value
                    End If
                End If
            Next

            If Not (dept = "") Then
                chartFilter.departments = dept
            Else
                chartFilter.departments = ""
            End If

            If chkExcludeCM.Checked Then
                chartFilter.flagExcludeCurMonth = 1
            Else
                chartFilter.flagExcludeCurMonth = 0
            End If

            If chkActiveProjects.Checked Then
                chartFilter.flagActiveProjects = 1
            Else
                chartFilter.flagActiveProjects = 0
            End If
            ' Both radio lists need a selection. A missing one throws here, and the Catch skips
            ' the save.
            chartFilter.reimbStatus = CInt(rdlReimbursable.SelectedItem.Value)
            chartFilter.chargeStatus = CInt(rdlCharge.SelectedItem.Value)
            chartFilter.ol_client_id = Session("gs_ol_client")

            Dim leaders As String = ""

            For iProjectLeader = 0 To chkLeader.Items.Count - 1
                If chkLeader.Items(iProjectLeader).Selected Then
                    If leaders = "" Then
                        leaders = chkLeader.Items(iProjectLeader).Value
                    Else
                        leaders = leaders & "," & chkLeader.Items(iProjectLeader).Value
                    End If
                End If
            Next

            If Not (leaders = "") Then
                chartFilter.leaderFilter = leaders
            Else
                chartFilter.leaderFilter = ""
            End If

            ' Stored per user and chart id with formName "Dashboard".
            chartFilter.saveChartFilters(Session("gs_user_id").ToString, hdn_charId.Value)
        Catch ex As Exception

        End Try

        ' Runs even when saving failed. Rebinding replaces the list items, so checked filters come
        ' back cleared on the returned page.
        fp_fillChartFilters()
    End Sub

    ''' <summary>
    ''' Copies the stored DashboardState text, trimmed, into the given hidden field. It returns no
    ''' value. A failure leaves the field as it was.
    ''' </summary>
    Private Function fp_GetDashboardState(ByRef hdnState As HiddenField) As String
        Dim dt As New DataTable
        Dim strDashboardState As String
        Try

            strDashboardState = gf_GetSettings(Session("gs_user_id"), "DashboardState", "", "String")
            hdnState.Value = strDashboardState.Trim
        Catch ex As Exception

        Finally
            dt = Nothing

        End Try
    End Function

    Private Sub lnk_ListTE_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnk_ListTE.Click
        Try


            ' Passes the ids of the slips rendered in the grid to the list page, each quoted: ids
            ' 12 and 15 give '12','15'. Only rows on the shown page are included.
            Session("slipsid") = String.Join(",", grid_TimeAndExpense_Dashboard.Rows.Cast(Of Object)().Select(Function(teg) "'" & teg.cells(0).text & "'").ToArray())

            Response.Redirect("../TimeExpense/TEList.aspx?page=Time")
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Shared sort endpoint driven by the query string. It reuses the SQL a loader stored under
    ''' &lt;grid id&gt;_SQL, appends the chosen order, and writes the rows back as serialized pairs.
    ''' The GridCollecton session list and its "grid:expression:direction" entries are the same ones
    ''' the instance sortGrid uses.
    ''' </summary>
    Public Shared Sub sortGrid(ByVal context As HttpContext)
        Try
            If (context.Session("GridCollecton") Is Nothing) Then
                context.Session("GridCollecton") = New List(Of String)
            End If
            Dim GridCollecton As List(Of String) = DirectCast(context.Session("GridCollecton"), List(Of String))
            Dim sortOrder = "ASC"
            Dim flaggrid As Boolean = False
            Dim ID = context.Request.QueryString("ID")
            Dim SortExpression = context.Request.QueryString("SortExpression")
            Dim f_sql = CStr(context.Session(ID & "_SQL"))

            ' Without stored SQL for that grid, nothing is written to the response.
            If String.IsNullOrEmpty(f_sql) Then Exit Sub
            ' The pattern allows only letters, digits, underscore, dot and square brackets. So
            ' "P.project_number" passes, while "name DESC" or anything with a colon fails. A
            ' colon-free expression keeps each stored entry at exactly three parts.
            If SortExpression Is Nothing OrElse Not System.Text.RegularExpressions.Regex.IsMatch(SortExpression, "^[A-Za-z0-9_\.\[\]]+$") Then Exit Sub
            ' Same grid and same expression flips the direction; a new expression resets it to
            ' ASC. For example, "grid_Contacts:contact_name:ASC" becomes DESC on a second
            ' contact_name click, and ASC on a company_name click.
            For Each elem As String In GridCollecton
                If ID = elem.Split(":"c)(0) Then
                    sortOrder = If(CStr(elem.Split(":"c)(2)) = "ASC", "DESC", "ASC")
                    If (SortExpression) <> (elem.Split(":"c)(1)) Then
                        sortOrder = "ASC"
                    End If
                    GridCollecton(GridCollecton.IndexOf(elem)) = ID & ":" & SortExpression & ":" & sortOrder
                    flaggrid = True
                    ' Exit For must stay right after the replacement. Setting a List element
                    ' changes its version, and the next For Each step would then throw.
                    Exit For
                End If
            Next

            Dim dt As DataTable = TypeHelper.gf_GetDataTable(f_sql & " ORDER BY " & SortExpression & " " & sortOrder)
            If dt Is Nothing Then Exit Sub
            If Not flaggrid Then
                ' A grid seen for the first time is recorded as ASC only after its query has
                ' returned a table.
                GridCollecton.Add(ID & ":" & SortExpression & ":ASC")
            End If
            dt.TableName = "AO"
            context.Response.ContentType = "application/json"
            Dim javascriptSerializer = New System.Web.Script.Serialization.JavaScriptSerializer()
            ' Each key/value pair of the converted table is serialized and written separately, one
            ' after another, after the buffered output is cleared.
            Dim dataDictionary = JSONHelper.DataTableToJson(dt)
            HttpContext.Current.Response.Clear()
            For Each x As KeyValuePair(Of String, Object) In dataDictionary
                context.Response.Write(javascriptSerializer.Serialize(x))
            Next
            ' Stores the choice under <user id>_<grid id>, the key lf_GetSortOrder reads, so the
            ' next first load uses this order.
            gf_WriteSettings("", HttpContext.Current.Session("gs_user_ID").ToString & "_" & ID, SortExpression & " " & sortOrder)

        Catch ex As Exception
        End Try
    End Sub

    Private Sub grid_project_performance_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles grid_project_performance.RowDataBound


        If e.Row.RowType = DataControlRowType.DataRow Then
            ' Cell 0 supplies the project id for the quick view link.
            e.Row.Cells(1).Attributes.Add("onclick", "javascript:window.location.href='../Project/ProjectDetailView.aspx?pid=" & e.Row.Cells(0).Text & "&page=Project&_setTab=ProjectGeneral&PanelToShow=pnlQuickview'")
            e.Row.Cells(1).Attributes.Add("onMouseOver", "this.style.cursor='pointer'")
            e.Row.Cells(1).ToolTip = "Show Project Performance Detail"
            e.Row.Cells(1).Text = TypeHelper.TruncateString(e.Row.Cells(1).Text, 16, True)
            ' Cells 2 to 4 hold money. Each is formatted with no decimals, the formatted text
            ' becomes the tooltip, and then it is cut to 10 characters.
            e.Row.Cells(2).Text = AOCulture.gf_ApplyCurrencyFormat(e.Row.Cells(2).Text, 0)
            e.Row.Cells(2).ToolTip = e.Row.Cells(2).Text
            e.Row.Cells(2).Text = TypeHelper.TruncateString(e.Row.Cells(2).Text, 10, False)
            e.Row.Cells(3).Text = AOCulture.gf_ApplyCurrencyFormat(e.Row.Cells(3).Text, 0)
            e.Row.Cells(3).ToolTip = e.Row.Cells(3).Text
            e.Row.Cells(3).Text = TypeHelper.TruncateString(e.Row.Cells(3).Text, 10, False)
            e.Row.Cells(4).Text = AOCulture.gf_ApplyCurrencyFormat(e.Row.Cells(4).Text, 0)
            e.Row.Cells(4).ToolTip = e.Row.Cells(4).Text
            e.Row.Cells(4).Text = TypeHelper.TruncateString(e.Row.Cells(4).Text, 10, True)
            e.Row.Cells(5).ToolTip = e.Row.Cells(5).Text
        Else

        End If


    End Sub
    ''' <summary>
    ''' Handles sorting for all seven grids through one shared GridCollecton toggle. It then reloads
    ''' the grid that raised the event with the new "expression direction" order. Here the
    ''' expression comes from the grid's own SortExpression rather than a request value.
    ''' </summary>
    Public Sub sortGrid(ByVal sender As Object, ByVal e As GridViewSortEventArgs) Handles grdConnectedUsers.Sorting, grid_Contacts.Sorting, grid_TimeAndExpense_Dashboard.Sorting, grid_Projects.Sorting,
        grid_ToDo_Dashboard.Sorting, grid_Appointments_Dashboard.Sorting, grid_project_performance.Sorting
        Try

            If (Session("GridCollecton") Is Nothing) Then
                Session("GridCollecton") = New List(Of String)
            End If
            Dim GridCollecton As List(Of String) = DirectCast(Session("GridCollecton"), List(Of String))
            Dim sortOrder = "ASC"
            Dim flaggrid As Boolean = False
            For Each elem As String In GridCollecton
                If sender.ID = elem.Split(":"c)(0) Then
                    sortOrder = If(CStr(elem.Split(":"c)(2)) = "ASC", "DESC", "ASC")
                    If (e.SortExpression) <> (elem.Split(":"c)(1)) Then
                        sortOrder = "ASC"
                    End If
                    GridCollecton(GridCollecton.IndexOf(elem)) = sender.ID & ":" & e.SortExpression & ":" & sortOrder
                    flaggrid = True
                    Exit For
                End If
            Next
            ' The preference is saved before the reload, so it persists even if the reload fails.
            gf_WriteSettings("", Session("gs_user_ID").ToString & "_" & sender.ID, e.SortExpression & " " & sortOrder)

            ' Dispatches on the raising grid's ID. Each loader also refreshes that grid's session
            ' SQL and the hidden sort list.
            If sender.ID = "grid_TimeAndExpense_Dashboard" Then
                fp_GetTimeExpenseSlips(, e.SortExpression & " " & sortOrder)
            ElseIf sender.ID = "grid_Appointments_Dashboard" Then
                fp_GetAppointmentsAndMilestones(, e.SortExpression & " " & sortOrder)
            ElseIf sender.ID = "grid_Contacts" Then
                fp_GetContacts(e.SortExpression & " " & sortOrder)
            ElseIf sender.ID = "grid_Projects" Then
                fp_GetProjects(e.SortExpression & " " & sortOrder)
            ElseIf sender.ID = "grid_ToDo_Dashboard" Then
                fp_GetToDoLists(, e.SortExpression & " " & sortOrder)
            ElseIf sender.ID = "grid_project_performance" Then
                fp_GetProjectsPerformance(e.SortExpression & " " & sortOrder)
            ElseIf sender.ID = "grdConnectedUsers" Then
                fp_GetConnectedUsers(e.SortExpression & " " & sortOrder)
            End If

            ' A grid's first sort is recorded as ASC after the reload.
            If Not flaggrid Then
                GridCollecton.Add(sender.ID & ":" & e.SortExpression & ":ASC")
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' PostPaint fires for each chart element, and only the pass for the whole chart draws. It
    ''' draws a black line across the full width, 31 pixels above the bottom edge: a 300-pixel chart
    ''' gets it at y = 269.
    ''' </summary>
    Protected Sub AR_Chart_chart_PostPaint(sender As Object, e As ChartPaintEventArgs)
        Try
            If TypeOf e.ChartElement Is Chart Then
                ' Draw bottom border line 
                e.ChartGraphics.Graphics.DrawLine(Pens.Black, New Point(0, e.Chart.Height.Value - 31), New Point(e.Chart.Width.Value, e.Chart.Height.Value - 31))
            End If


        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Reads the stored sort for a grid under the key &lt;user id&gt;_&lt;gridName&gt;, for example
    ''' abc_grid_Contacts. The passed sortOrder is returned when nothing is stored or when the
    ''' lookup throws.
    ''' </summary>
    Function lf_GetSortOrder(gridName As String, sortOrder As String) As String
        Try
            Return gf_GetSettings("", Session("gs_user_ID").ToString & "_" & gridName, sortOrder, "String")
        Catch ex As Exception
            Return sortOrder
        End Try
    End Function


End Class
