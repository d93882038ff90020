Imports System.Web.UI
Imports System.Web.UI.WebControls

''' <summary>
''' Code-behind for a project chart page: the user picks a chart category, the page loads that
''' chart's stored SQL series queries, narrows them to the project held in Session("pid") plus any
''' saved or posted filters, and draws the results on preview_chart. The filter choices for each
''' user and chart are saved through btnSaveFilters.
''' </summary>
Public Class ChartDetail
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Shared by the series readers in fp_CreateCharts and replaced with a new SQLNative at the
    ''' start of each call, so no reader state carries over between chart draws.
    ''' </summary>
    Dim nativeSql As SQLNative
    ''' <summary>
    ''' Runs on every request. It checks the session, publishes product settings to client script,
    ''' fills the lists and draws the first chart on the initial request, and redraws the chart when
    ''' the filter save button posted back.
    ''' </summary>
    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        ' A session whose stored ID no longer matches the current session ID is treated as
        ' expired. The timeout message is written and Response.End stops the request, so none of
        ' the chart code below runs.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        ' Hidden fields carry the product flavor and mode to client-side script on the page; they
        ' are registered on postbacks as well as on the first request.
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        ' The order matters here. Users must be bound before fp_LoadFilterData, because it ticks
        ' saved users by value. Categories must be bound before it too, because its query uses
        ' ddCategory.SelectedValue. The explicit handler call then draws the chart for the first
        ' category.
        If Not Me.Page.IsPostBack Then

            fp_fillEmployeeDD()

            fp_fillCategoryDD()
            fp_LoadFilterData()
            ddCategory_SelectedIndexChanged(Nothing, Nothing)
        End If

        ' In Web Forms, button click events fire after Page_Load. The chart is therefore redrawn
        ' here from the filter controls as posted, before btnSave_Click stores them. The handler
        ' is told not to reload the saved filters, so the posted values are not overwritten.
        If (Request(postEventSourceID) IsNot Nothing) AndAlso Request(postEventSourceID).Equals("btnSaveFilters") Then
            ddCategory_SelectedIndexChanged(Nothing, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Binds the principal checklist with user_id as each item's value and clc_user_name as its
    ''' text. Saved filters and the SQL IN lists both match on these values. A null or empty result
    ''' leaves the list as it was.
    ''' </summary>
    Private Sub fp_fillEmployeeDD()

        Dim sqlstring As String = "SELECT user_id, clc_user_name FROM user_table ORDER BY clc_user_name ASC"
        Dim dtDept As New DataTable
        dtDept = gf_GetDataTable2(Session("cnGlobal"), sqlstring)
        If Not (dtDept Is Nothing OrElse dtDept.Rows.Count <= 0) Then
            chkPrincipal.DataSource = dtDept
            chkPrincipal.DataTextField = "clc_user_name"
            chkPrincipal.DataValueField = "user_id"
            chkPrincipal.DataBind()
        End If
    End Sub
    ''' <summary>
    ''' Fills the category list with every chart except the two dashboard charts. The name is
    ''' upper-cased before the NOT IN test, so the exclusion ignores case. chart_id becomes the item
    ''' value and is later parsed as a Guid when filters are saved.
    ''' </summary>
    Private Sub fp_fillCategoryDD()

        Dim sqlstring As String = "SELECT chart_id, chart_name from Chart where upper(chart_name) not in('DASHBOARD TIME AND EXPENSE','DASHBOARD HOURS') ORDER BY chart_name ASC "
        Dim dtchartname As New DataTable
        dtchartname = gf_GetDataTable2(Session("cnGlobal"), sqlstring)

        If Not (dtchartname Is Nothing OrElse dtchartname.Rows.Count <= 0) Then
            ddCategory.DataTextField = "chart_name"

            ddCategory.DataValueField = "chart_id"
            ddCategory.DataSource = dtchartname
            ddCategory.DataBind()
        End If
    End Sub
    ''' <summary>
    ''' Handles real selection changes and is also called directly with Nothing arguments from
    ''' Page_Load. It turns the chart name into a one- or two-letter flag for fp_CreateCharts. A
    ''' name not listed below draws nothing.
    ''' </summary>
    Protected Sub ddCategory_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ddCategory.SelectedIndexChanged
        ' SelectedIndex is -1 when the category list is empty, for example when the Chart query
        ' returned no rows; nothing is drawn then.
        If ddCategory.SelectedIndex <> -1 Then
            Dim flag As String = ""
            ' On a save postback, the filter controls already hold what the user posted, so saved
            ' filters are not reloaded. In every other case the saved filters for the newly chosen
            ' chart replace whatever the controls showed. On the first request fp_LoadFilterData
            ' therefore runs twice, once from Page_Load and once here.
            If (Request(postEventSourceID) IsNot Nothing) AndAlso Request(postEventSourceID).Equals("btnSaveFilters") Then

            Else
                fp_LoadFilterData()
            End If

            ' Matching uses the exact display text, so renaming a chart row in the database stops
            ' it from drawing. The "A" flag for Accounts Receivable has no branch of its own in
            ' fp_CreateCharts and falls through to the aging-bucket Else branch there.
            If ddCategory.SelectedItem.Text = "Hours" Then
                flag = "H"
                fp_CreateCharts(flag, ddCategory.SelectedValue)
            ElseIf ddCategory.SelectedItem.Text = "Accounts Receivable" Then
                flag = "A"
                fp_CreateCharts(flag, ddCategory.SelectedValue)
            ElseIf ddCategory.SelectedItem.Text = "Invoiced" Then
                flag = "I"
                fp_CreateCharts(flag, ddCategory.SelectedValue)
            ElseIf ddCategory.SelectedItem.Text = "Profitability" Then
                flag = "P"
                fp_CreateCharts(flag, ddCategory.SelectedValue)
            ElseIf ddCategory.SelectedItem.Text = "Realization" Then
                flag = "R"
                fp_CreateCharts(flag, ddCategory.SelectedValue)
            ElseIf ddCategory.SelectedItem.Text = "Time and Expenses" Then
                flag = "T"
                fp_CreateCharts(flag, ddCategory.SelectedValue)
            ElseIf ddCategory.SelectedItem.Text = "Payments" Then
                flag = "PT"
                fp_CreateCharts(flag, ddCategory.SelectedValue)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Restores the current user's saved filters for the selected chart on this form into the date
    ''' range, principal list, exclude-month box and the two radio lists. fb_HasSavedFilters is set
    ''' True when any saved value is applied, and fp_CreateCharts checks it to decide whether to
    ''' apply the filters at all.
    ''' </summary>
    Private Sub fp_LoadFilterData()
        Dim sqlstring As String
        ' Reset first, so a True left in ViewState by the previous chart does not make the next
        ' chart apply filters it has no saved row for.
        ViewState("fb_HasSavedFilters") = False
        ' The chart id has its quotes doubled before it goes into the statement. The session user
        ' id is put in as it stands.
        sqlstring = "SELECT * FROM ChartFilters where user_id = '" & Session("gs_user_id").ToString & "' AND  form_name='Project Charts' AND  chart_id = '" & ddCategory.SelectedValue.Replace("'", "''") & "'"
        Dim dtuserfilters As New DataTable
        dtuserfilters = gf_GetDataTable2(Session("cnGlobal"), sqlstring)
        ' Only the first matching row is read. Appending & "" turns a DBNull column into an empty
        ' string, so the empty checks below also cover database nulls.
        If Not (dtuserfilters Is Nothing OrElse dtuserfilters.Rows.Count <= 0) Then
            Dim dateFrom, dateTo As DateTime
            ' A named range other than Custom or -None- is turned into concrete dates by
            ' gp_selStaticDate each time the filters load. A saved named range therefore moves
            ' with the current date, while Custom falls to the explicit dateFrom and dateTo
            ' columns.
            If dtuserfilters.Rows(0)("filter_range") & "" <> "" AndAlso dtuserfilters.Rows(0)("filter_range") & "" <> "Custom" AndAlso dtuserfilters.Rows(0)("filter_range") & "" <> "-None-" Then

                gp_selStaticDate(dtuserfilters.Rows(0)("filter_range") & "", dateFrom, dateTo)


                dateRange.FromDate = AOCulture.gf_ConvertToSystemDate(dateFrom)
                dateRange.ToDate = AOCulture.gf_ConvertToSystemDate(dateTo)
                Me.ViewState("fb_HasSavedFilters") = True
            Else

                ' The explicit dates are restored one side at a time. A side with no stored value
                ' is cleared on the selector, so a half-open saved range shows one date and one
                ' empty box.
                If dtuserfilters.Rows(0)("dateFrom") & "" <> "" Then
                    dateRange.FromDate = CDate(dtuserfilters.Rows(0)("dateFrom"))
                    Me.ViewState("fb_HasSavedFilters") = True
                Else
                    dateRange.lf_Clear(DateTimeRangeSelector.DateType.FromDate)
                End If
                If dtuserfilters.Rows(0)("dateTo") & "" <> "" Then
                    dateRange.ToDate = CDate(dtuserfilters.Rows(0)("dateTo"))
                    Me.ViewState("fb_HasSavedFilters") = True
                Else
                    dateRange.lf_Clear(DateTimeRangeSelector.DateType.ToDate)
                End If
            End If


            Dim empl As String = ""
            ' userfilter holds the saved user ids as one comma-separated string, in the format
            ' btnSave_Click writes.
            empl = dtuserfilters.Rows(0)("userfilter") & ""


            If empl <> "" Then
                ' The text counts every saved id, while the hidden count only counts ids still
                ' present in the list. For example, saved "a,b,c" with b no longer in the list
                ' shows "3 Users(s) Selected" but leaves the hidden count at 2.
                txtPrincipal.Text = empl.Split(",").Length.ToString + " Users(s) Selected"
                hdn_selectedPrincipalCount.Value = "0"
                For i As Integer = 0 To (empl.Split(",").Length - 1)

                    ' The string is split again on every pass; FindByValue returns Nothing for an
                    ' id that is no longer bound, and that id is then skipped.
                    Dim savedItem As ListItem = chkPrincipal.Items.FindByValue(empl.Split(",")(i))
                    If savedItem IsNot Nothing Then
                        savedItem.Selected = True
                        ' The hidden field stores text, so the count is converted to Double,
                        ' incremented, and implicitly converted back to a string.
                        hdn_selectedPrincipalCount.Value = CType(hdn_selectedPrincipalCount.Value, Double) + 1
                    End If
                    ' Set for each saved id, whether or not it matched a list item.
                    Me.ViewState("fb_HasSavedFilters") = True
                Next
            End If

            If dtuserfilters.Rows(0)("flagExcludeCurMonth") & "" <> "" Then
                ' The stored value goes through CType to Boolean, so a numeric 1 or 0 becomes
                ' checked or unchecked.
                chkExcludeThisMonth.Checked = CType(dtuserfilters.Rows(0)("flagExcludeCurMonth"), Boolean)
                Me.ViewState("fb_HasSavedFilters") = True
            End If

            If dtuserfilters.Rows(0)("chargeStatus") & "" <> "" Then
                ' The stored code picks a radio item by position: "0" selects item 0, "1" selects
                ' item 1, and any other non-empty value selects item 2. The fees chart later reads
                ' the chosen item's text, so item order and text on the page must stay in line
                ' with these codes.
                If dtuserfilters.Rows(0)("chargeStatus").ToString = "0" Then
                    rdlCharge.Items(0).Selected = True
                ElseIf dtuserfilters.Rows(0)("chargeStatus").ToString = "1" Then
                    rdlCharge.Items(1).Selected = True
                Else
                    rdlCharge.Items(2).Selected = True
                End If
                Me.ViewState("fb_HasSavedFilters") = True
            End If
            If dtuserfilters.Rows(0)("reimbStatus") & "" <> "" Then
                ' Uses the same code-to-position rule as chargeStatus, applied to the reimbursable
                ' radio list.
                If dtuserfilters.Rows(0)("reimbStatus").ToString = "0" Then
                    rdlReimbursable.Items(0).Selected = True
                ElseIf dtuserfilters.Rows(0)("reimbStatus").ToString = "1" Then
                    rdlReimbursable.Items(1).Selected = True
                Else
                    rdlReimbursable.Items(2).Selected = True
                End If
                Me.ViewState("fb_HasSavedFilters") = True
            End If
        Else
            ' No saved row: the date boxes, exclude flag and principal ticks are cleared so values
            ' from the previous chart do not carry over. The radio lists keep their current
            ' selection.
            chkExcludeThisMonth.Checked = False
            CType(dateRange.FindControl("txtfromdate"), TextBox).Text = ""
            CType(dateRange.FindControl("txttodate"), TextBox).Text = ""
            For i As Integer = 0 To chkPrincipal.Items.Count - 1
                chkPrincipal.Items(i).Selected = False
            Next
            txtPrincipal.Text = ""

        End If

    End Sub
    ''' <summary>
    ''' Looks up the selected chart's series rows and draws the branch for the given flag. Each
    ''' stored query is adapted by string replacement. Most branches insert "predicate AND "
    ''' directly after every "WHERE"; String.Replace hits every occurrence, so each WHERE of a union
    ''' gets the predicate. The Realization and Payments-default branches instead append after an
    ''' exact "ol_client_id = 1" text. The changed SQL is kept in ViewState entries. Any exception
    ''' is caught at the end and traced, so a failing step leaves the chart with whatever was added
    ''' before it.
    ''' </summary>
    Private Sub fp_CreateCharts(ByVal flag As String, ByVal chartId As String)
        Dim chartDTL As String = ""
        nativeSql = New SQLNative
        Try


            Dim dtSeries, dtlabel As New DataTable
            Dim k As Integer

            ' Returns one row per series of the chart: chart_id, chart_name, series_sql_query,
            ' series_label. ItemArray(2) below is therefore the series SQL text, and series_label
            ' is used to pick the row for each series.
            chartDTL = "SELECT chart.chart_id,chart.chart_name,chart_series.series_sql_query,chart_series.series_label from chart INNER JOIN chart_series ON chart.chart_id=chart_series.chart_id WHERE chart.chart_id='" & Replace(chartId, "'", "''") & "' ORDER By chart_name ASC;"

            dtSeries = gf_GetDataTable2(Session("cnGlobal"), chartDTL)
            ' An interval of 1 gives the X axis a label for each category, so no month is skipped
            ' when there are many.
            preview_chart.ChartAreas("chartArea").AxisX.Interval = 1


            ' A chart with no series rows draws nothing at all, not even a title.
            If dtSeries Is Nothing OrElse dtSeries.Rows.Count = 0 Then
                Return
            End If
            If (flag = "I") Then

                preview_chart.Titles.Add(ddCategory.SelectedItem.Text)
                Dim invoicedseries As New System.Web.UI.DataVisualization.Charting.Series

                ' The project predicate is inserted first. Later insertions also go directly after
                ' WHERE, so they end up in front of it, and each one ends in AND so the clauses
                ' stay joined.
                Me.ViewState("Invoiced") = (dtSeries.Rows(0)("series_sql_query").ToString()).Replace("WHERE", "WHERE P.project_id = '" & Session("pid").ToString & "' AND ")
                ' Filters are applied only on a save postback or when saved filters were restored.
                ' Otherwise the chart shows the project's data without date limits.
                If ((Request(postEventSourceID) IsNot Nothing) AndAlso Request(postEventSourceID).Equals("btnSaveFilters")) OrElse (Me.ViewState("fb_HasSavedFilters") = True) Then

                    If dateRange.FromDate IsNot Nothing AndAlso dateRange.ToDate IsNot Nothing Then
                        ' Both ends of the range are needed; a range with only one date is ignored
                        ' and no date limit is added.
                        If dateRange.FromDate.Value.ToString <> "" AndAlso dateRange.ToDate.Value.ToString <> "" Then
                            ' yyyyMMdd with the invariant culture gives an eight-digit string with
                            ' no separators, which SQL Server reads the same way whatever the
                            ' session's language and date settings.
                            Dim sqlFrom As String = AOCulture.gf_ConvertToSystemDate(dateRange.FromDate).ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture)
                            Dim sqlTo As String = AOCulture.gf_ConvertToSystemDate(dateRange.ToDate).ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture)
                            ' After this replacement the clause reads "WHERE I.invoice_date
                            ' BETWEEN from AND to AND P.project_id = pid AND" followed by the
                            ' stored condition. The date test is inclusive at both ends.
                            Me.ViewState("Invoiced") = (Me.ViewState("Invoiced").ToString).Replace("WHERE", "WHERE I.invoice_date BETWEEN '" & sqlFrom & "' AND '" & sqlTo & "' AND ")
                        End If



                    End If
                    invoicedseries.Points.Clear()

                End If

                ' The ViewState entry holds the final SQL, so the reader runs the query with every
                ' filter built above.
                Dim reader1 = nativeSql.ExecuteSqlReader(Me.ViewState("Invoiced"))

                ' Month names become the X categories and Amount the values, in the order the
                ' query returns them; the reader is closed right after binding.
                invoicedseries.Points.DataBindXY(reader1, "MyMonthName", reader1, "Amount")
                reader1.Close()
                invoicedseries.Color = System.Drawing.Color.Green
                invoicedseries.LegendText = "Invoices"


                For j As Integer = 0 To invoicedseries.Points.Count - 1

                    ' Tooltips show each bar's value with the currency format from AOCulture at
                    ' two decimals.
                    invoicedseries.Points(j).ToolTip = AOCulture.gf_ApplyCurrencyFormat(invoicedseries.Points(j).YValues(0).ToString(), 2)

                Next

                preview_chart.Series.Add(invoicedseries)
                preview_chart.ChartAreas("chartArea").AxisX.Title = "Month/Year"
                preview_chart.ChartAreas("chartArea").AxisY.Title = AOCulture.gf_getCurrencySymbol() & " Invoiced"
                preview_chart.ChartAreas("chartArea").AxisX.MajorGrid.Enabled = False



            ElseIf (flag = "H") Then
                preview_chart.Titles.Add(ddCategory.SelectedItem.Text)
                Dim chargeHours, noChargeHours As New System.Web.UI.DataVisualization.Charting.Series

                ' The three series are picked by label. A missing label makes Select return an
                ' empty array, so (0) throws; the outer Catch traces it and the chart keeps only
                ' its title.
                Me.ViewState("UnionQuery") = (dtSeries.Select("series_label='UnionQuery'")(0).ItemArray(2).ToString).Replace("WHERE", "WHERE P.project_id = '" & Session("pid").ToString & "' AND  ")
                Me.ViewState("Charge") = (dtSeries.Select("series_label='Charge'")(0).ItemArray(2).ToString).Replace("WHERE", "WHERE P.project_id = '" & Session("pid").ToString & "' AND ")
                Me.ViewState("NoCharge") = (dtSeries.Select("series_label='No Charge'")(0).ItemArray(2).ToString).Replace("WHERE", "WHERE P.project_id = '" & Session("pid").ToString & "' AND ")
                ' Same filter rule as the Invoiced branch: applied on a save postback or when
                ' saved filters were loaded.
                If ((Request(postEventSourceID) IsNot Nothing) AndAlso Request(postEventSourceID).Equals("btnSaveFilters")) OrElse (Me.ViewState("fb_HasSavedFilters") = True) Then

                    If dateRange.FromDate IsNot Nothing AndAlso dateRange.ToDate IsNot Nothing Then
                        If dateRange.FromDate.Value.ToString <> "" AndAlso dateRange.ToDate.Value.ToString <> "" Then
                            Dim sqlFrom As String = AOCulture.gf_ConvertToSystemDate(dateRange.FromDate).ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture)
                            Dim sqlTo As String = AOCulture.gf_ConvertToSystemDate(dateRange.ToDate).ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture)
                            Me.ViewState("UnionQuery") = (Me.ViewState("UnionQuery").ToString).Replace("WHERE", "WHERE TE.slip_date BETWEEN '" & sqlFrom & "' AND '" & sqlTo & "' AND ")
                            Me.ViewState("Charge") = (Me.ViewState("Charge").ToString).Replace("WHERE", "WHERE TE.slip_date BETWEEN '" & sqlFrom & "' AND '" & sqlTo & "' AND ")
                            Me.ViewState("NoCharge") = (Me.ViewState("NoCharge").ToString).Replace("WHERE", "WHERE TE.slip_date BETWEEN '" & sqlFrom & "' AND '" & sqlTo & "' AND ")
                        End If
                    End If
                    ' SelectedItem is Nothing when no user is ticked. In that case no user
                    ' restriction is added and all users' hours appear.
                    If chkPrincipal.SelectedItem IsNot Nothing Then
                        Dim strpd As String = ""
                        ' Builds a quoted, comma-separated list with embedded quotes doubled.
                        ' Ticked ids a and b give "'a','b'", which goes into IN(...).
                        For Each li In chkPrincipal.Items
                            If li.Selected Then
                                If strpd = "" Then
                                    strpd += "'" & Replace(li.Value, "'", "''") & "'"
                                Else
                                    strpd += ",'" & Replace(li.Value, "'", "''") & "'"
                                End If

                            End If
                        Next
                        Me.ViewState("UnionQuery") = (Me.ViewState("UnionQuery").ToString).Replace("WHERE", "WHERE  TE.User_id  IN(" & strpd & " ) AND ")
                        Me.ViewState("Charge") = (Me.ViewState("Charge").ToString).Replace("WHERE", "WHERE  TE.User_id  IN(" & strpd & " ) AND ")
                        Me.ViewState("NoCharge") = (Me.ViewState("NoCharge").ToString).Replace("WHERE", "WHERE  TE.User_id  IN(" & strpd & " ) AND ")
                    End If
                    chargeHours.Points.Clear()
                    noChargeHours.Points.Clear()
                End If
                ' The union query gives the set of months for the X axis. Each of its rows becomes
                ' one category in the order returned.
                Dim dt As DataTable
                dt = gf_GetDataTable2(Session("cnGlobal"), Me.ViewState("UnionQuery"))

                ' Both series are prefilled with zero for every month, so they share the same
                ' categories in the same order. A month with no charge or no-charge rows stays at
                ' zero instead of shifting later columns.
                For i As Integer = 0 To dt.Rows.Count - 1

                    chargeHours.Points.AddXY(dt.Rows(i)("MyMonthName"), New Object() {0})
                    noChargeHours.Points.AddXY(dt.Rows(i)("MyMonthName"), New Object() {0})

                Next


                Dim reader1 = nativeSql.ExecuteSqlReader(Me.ViewState("Charge"))
                chargeHours.LegendText = "Charge"
                chargeHours.ChartType = DataVisualization.Charting.SeriesChartType.Column
                chargeHours.Color = System.Drawing.ColorTranslator.FromHtml("#2F9143")
                chargeHours.BackGradientStyle = DataVisualization.Charting.GradientStyle.TopBottom
                chargeHours.BackSecondaryColor = System.Drawing.ColorTranslator.FromHtml("#96C440")
                ' The Try/Finally closes the charge reader even if a month lookup inside the loop
                ' throws.
                Try
                    ' Each row's month is found in the union table and its row index is used as
                    ' the point index. A month missing from the union table makes Select return an
                    ' empty array, which throws and ends the draw through the outer Catch.
                    While reader1.Read
                        'Index of charge hour(per employee) in the table(table[0])
                        k = dt.Rows.IndexOf(dt.Select("MyMonthName='" + reader1("MyMonthName") + "'")(0))


                        ' The zero placeholder is replaced with the month's hours, and the raw
                        ' value is used as the tooltip.
                        chargeHours.Points(k).SetValueY(reader1("Hours"))
                        chargeHours.Points(k).ToolTip = reader1("Hours")


                    End While
                Finally
                    reader1.Close()
                End Try


                ' The no-charge reader has no Finally, so an exception in its loop leaves it open
                ' until the outer handler runs.
                Dim reader2 = nativeSql.ExecuteSqlReader(Me.ViewState("NoCharge"))
                noChargeHours.LegendText = "No Charge"
                noChargeHours.Color = System.Drawing.ColorTranslator.FromHtml("#3D89C8")
                noChargeHours.ChartType = DataVisualization.Charting.SeriesChartType.Column
                While reader2.Read
                    'Index of no-charge hour(per employee) in the table(table[0])
                    k = dt.Rows.IndexOf(dt.Select("MyMonthName='" + reader2("MyMonthName") + "'")(0))


                    noChargeHours.Points(k).SetValueY(reader2("Hours"))
                    noChargeHours.Points(k).ToolTip = reader2("Hours")

                End While
                reader2.Close()

                ' Series are added charge first, which sets their order in the legend and side by
                ' side in each month's column group.
                preview_chart.Series.Add(chargeHours)

                preview_chart.Series.Add(noChargeHours)

                preview_chart.ChartAreas("chartArea").AxisX.Title = "Month/Year"
                preview_chart.ChartAreas("chartArea").AxisY.Title = "Hours"
                preview_chart.ChartAreas("chartArea").AxisX.MajorGrid.Enabled = False


            ElseIf (flag = "R") Then


                preview_chart.Titles.Add(ddCategory.SelectedItem.Text)

                ' Stacked columns put charge and no-charge efficiency for a month in one bar.
                Dim reiChargeHours, reiNoChargeHours As New System.Web.UI.DataVisualization.Charting.Series
                reiChargeHours.LegendText = "Charge"
                reiChargeHours.ChartType = DataVisualization.Charting.SeriesChartType.StackedColumn
                reiChargeHours.Color = System.Drawing.Color.Green


                reiNoChargeHours.LegendText = "No Charge"
                reiNoChargeHours.Color = System.Drawing.Color.LimeGreen
                reiNoChargeHours.ChartType = DataVisualization.Charting.SeriesChartType.StackedColumn


                ' This branch does not insert after a bare WHERE. It appends after the exact text
                ' "WHERE  TE.ol_client_id = 1" or "WHERE  T.ol_client_id = 1", including the two
                ' spaces. A stored query spelled differently gets no project restriction. The TE
                ' form is limited on P.project_id and the T form on T.project_id.
                Me.ViewState("UnionQuery") = (dtSeries.Select("series_label='UnionQuery'")(0).ItemArray(2).ToString).Replace("WHERE  TE.ol_client_id = 1", "WHERE  TE.ol_client_id = 1 AND P.project_id = '" & Session("pid").ToString & "' ").Replace("WHERE  T.ol_client_id = 1", "WHERE  T.ol_client_id = 1 AND T.project_id = '" & Session("pid").ToString & "'")

                Me.ViewState("Charge") = (dtSeries.Select("series_label='Charge'")(0).ItemArray(2).ToString).Replace("WHERE  TE.ol_client_id = 1", "WHERE  TE.ol_client_id = 1 AND P.project_id = '" & Session("pid").ToString & "' ").Replace("WHERE  T.ol_client_id = 1", "WHERE  T.ol_client_id = 1 AND T.project_id = '" & Session("pid").ToString & "'")
                Me.ViewState("NoCharge") = (dtSeries.Select("series_label='No Charge'")(0).ItemArray(2).ToString).Replace("WHERE  TE.ol_client_id = 1", "WHERE  TE.ol_client_id = 1 AND P.project_id = '" & Session("pid").ToString & "' ").Replace("WHERE  T.ol_client_id = 1", "WHERE  T.ol_client_id = 1 AND T.project_id = '" & Session("pid").ToString & "'")



                ' Same condition for applying filters as the other branches.
                If ((Request(postEventSourceID) IsNot Nothing) AndAlso Request(postEventSourceID).Equals("btnSaveFilters")) OrElse (Me.ViewState("fb_HasSavedFilters") = True) Then
                    If dateRange.FromDate IsNot Nothing AndAlso dateRange.ToDate IsNot Nothing Then
                        If dateRange.FromDate.Value.ToString <> "" AndAlso dateRange.ToDate.Value.ToString <> "" Then
                            Dim sqlFrom As String = AOCulture.gf_ConvertToSystemDate(dateRange.FromDate).ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture)
                            Dim sqlTo As String = AOCulture.gf_ConvertToSystemDate(dateRange.ToDate).ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture)
                            ' The search text is still at the front after the project was
                            ' appended, so the date lands between them. The clause becomes "WHERE
                            ' TE.ol_client_id = 1 AND TE.Slip_Date BETWEEN from AND to AND
                            ' P.project_id = pid".
                            Me.ViewState("Charge") = (Me.ViewState("Charge").ToString).Replace("WHERE  TE.ol_client_id = 1", "WHERE  TE.ol_client_id = 1 AND TE.Slip_Date BETWEEN '" & sqlFrom & "' AND '" & sqlTo & "' ").Replace("WHERE  T.ol_client_id = 1", "WHERE  T.ol_client_id = 1 AND T.Slip_Date BETWEEN '" & sqlFrom & "' AND '" & sqlTo & "' ")
                            Me.ViewState("NoCharge") = (Me.ViewState("NoCharge").ToString).Replace("WHERE  TE.ol_client_id = 1", "WHERE  TE.ol_client_id = 1 AND TE.Slip_Date BETWEEN '" & sqlFrom & "' AND '" & sqlTo & "' ").Replace("WHERE  T.ol_client_id = 1", "WHERE  T.ol_client_id = 1 AND T.Slip_Date BETWEEN '" & sqlFrom & "' AND '" & sqlTo & "' ")
                            Me.ViewState("UnionQuery") = (Me.ViewState("UnionQuery").ToString).Replace("WHERE  TE.ol_client_id = 1", "WHERE  TE.ol_client_id = 1 AND TE.Slip_Date BETWEEN '" & sqlFrom & "' AND '" & sqlTo & "' ").Replace("WHERE  T.ol_client_id = 1", "WHERE  T.ol_client_id = 1 AND T.Slip_Date BETWEEN '" & sqlFrom & "' AND '" & sqlTo & "' ")

                        End If
                    End If
                    If chkPrincipal.SelectedItem IsNot Nothing Then
                        Dim strpd As String = ""
                        For Each li In chkPrincipal.Items
                            If li.Selected Then
                                If strpd = "" Then
                                    strpd += "'" & Replace(li.Value, "'", "''") & "'"
                                Else
                                    strpd += ",'" & Replace(li.Value, "'", "''") & "'"
                                End If

                            End If
                        Next
                        ' The user list is appended after the client test, so it goes in front of
                        ' the date and project conditions added earlier. No trailing AND is
                        ' needed, because whatever followed the matched text starts with the AND
                        ' placed by the earlier appends.
                        Me.ViewState("Charge") = (Me.ViewState("Charge").ToString).Replace("WHERE  TE.ol_client_id = 1", "WHERE  TE.ol_client_id = 1 AND   TE.User_ID  IN(" & strpd & " )").Replace("WHERE  T.ol_client_id = 1", "WHERE  T.ol_client_id = 1 AND T.User_ID  IN(" & strpd & " ) ")
                        Me.ViewState("NoCharge") = (Me.ViewState("NoCharge").ToString).Replace("WHERE  TE.ol_client_id = 1", "WHERE  TE.ol_client_id = 1 AND   TE.User_ID  IN(" & strpd & " )").Replace("WHERE  T.ol_client_id = 1", "WHERE  T.ol_client_id = 1 AND T.User_ID  IN(" & strpd & " ) ")
                        Me.ViewState("UnionQuery") = (Me.ViewState("UnionQuery").ToString).Replace("WHERE  TE.ol_client_id = 1", "WHERE  TE.ol_client_id = 1 AND   TE.User_ID  IN(" & strpd & " )").Replace("WHERE  T.ol_client_id = 1", "WHERE  T.ol_client_id = 1 AND T.User_ID  IN(" & strpd & " ) ")
                    End If
                    reiChargeHours.Points.Clear()
                    reiNoChargeHours.Points.Clear()
                    ' Clears any series already on the chart in this request before this branch
                    ' adds its own two.
                    preview_chart.Series.Clear()
                End If

                Dim dt As DataTable
                dt = gf_GetDataTable2(Session("cnGlobal"), Me.ViewState("UnionQuery"))
                ' The charge reader is opened before the placeholders are built; it is only read
                ' after the loop below.
                Dim readerCharge = nativeSql.ExecuteSqlReader(Me.ViewState("Charge"))

                ' Every month from the union query gets a zero in both stacked series, so the
                ' stacks line up by index.
                For i As Integer = 0 To dt.Rows.Count - 1

                    reiChargeHours.Points.AddXY(dt.Rows(i)("MyMonthName"), New Object() {0})
                    reiNoChargeHours.Points.AddXY(dt.Rows(i)("MyMonthName"), New Object() {0})

                Next
                While readerCharge.Read
                    'Index of charge hour(per employee) in the table(table[0])
                    k = dt.Rows.IndexOf(dt.Select("MyMonthName='" + readerCharge("MyMonthName") + "'")(0))
                    ' The efficiency value replaces the zero, and the tooltip adds a percent sign
                    ' to the raw value.
                    reiChargeHours.Points(k).SetValueY(readerCharge("EFFICIENCY"))
                    reiChargeHours.Points(k).ToolTip = readerCharge("EFFICIENCY").ToString & "%"

                End While
                readerCharge.Close()

                Dim readerNoCharge = nativeSql.ExecuteSqlReader(Me.ViewState("NoCharge"))

                While readerNoCharge.Read
                    'Index of no-charge hour(per employee) in the table(table[0])
                    k = dt.Rows.IndexOf(dt.Select("MyMonthName='" + readerNoCharge("MyMonthName") + "'")(0))

                    reiNoChargeHours.Points(k).SetValueY(readerNoCharge("EFFICIENCY"))
                    reiNoChargeHours.Points(k).ToolTip = readerNoCharge("EFFICIENCY").ToString & "%"


                End While
                readerNoCharge.Close()

                preview_chart.Series.Add(reiChargeHours)
                preview_chart.Series.Add(reiNoChargeHours)
                preview_chart.ChartAreas("chartArea").AxisX.Title = "Month/Year"
                preview_chart.ChartAreas("chartArea").AxisY.Title = "% Efficiency"
                ' The Y axis is fixed at 0 to 100 percent; an efficiency above 100 goes past the
                ' top of the axis.
                preview_chart.ChartAreas("chartArea").AxisY.Maximum = 100
                preview_chart.ChartAreas("chartArea").AxisX.MajorGrid.Enabled = False


            ElseIf flag = "T" Then
                preview_chart.Titles.Add(ddCategory.SelectedItem.Text)

                ' Four column series: charge fees, no-charge fees, reimbursable expenses and
                ' non-reimbursable expenses, each filled from its own labelled query.
                Dim feesChargeHours, feesNoChargeHours, feesReimHours, feesNonReimHours As New System.Web.UI.DataVisualization.Charting.Series
                feesChargeHours.LegendText = "Charge"
                feesChargeHours.ChartType = DataVisualization.Charting.SeriesChartType.Column
                feesChargeHours.Color = System.Drawing.ColorTranslator.FromHtml("#2F9143")
                feesChargeHours.BackSecondaryColor = System.Drawing.ColorTranslator.FromHtml("#96C440")
                feesChargeHours.BackGradientStyle = DataVisualization.Charting.GradientStyle.TopBottom

                feesNoChargeHours.LegendText = "No Charge"
                feesNoChargeHours.Color = System.Drawing.ColorTranslator.FromHtml("#3D89C8")
                feesNoChargeHours.ChartType = DataVisualization.Charting.SeriesChartType.Column
                feesReimHours.LegendText = "Reimbursable"
                feesReimHours.ChartType = DataVisualization.Charting.SeriesChartType.Column
                feesReimHours.Color = System.Drawing.ColorTranslator.FromHtml("#E46E17")
                feesReimHours.BackSecondaryColor = System.Drawing.ColorTranslator.FromHtml("#FABF8F")
                feesReimHours.BackGradientStyle = DataVisualization.Charting.GradientStyle.TopBottom
                feesNonReimHours.LegendText = "Non-Reimbursable"
                feesNonReimHours.Color = System.Drawing.Color.Red
                feesNonReimHours.ChartType = DataVisualization.Charting.SeriesChartType.Column

                ' The union query gives the month categories. The five queries are picked by
                ' label, and each one gets the project predicate inserted after every WHERE.
                Me.ViewState("UnionQuery") = (dtSeries.Select("series_label='UnionQuery'")(0).ItemArray(2).ToString).Replace("WHERE", "WHERE p.project_id = '" & Session("pid").ToString & "' AND  ")
                Me.ViewState("Charge") = (dtSeries.Select("series_label='Charge'")(0).ItemArray(2).ToString).Replace("WHERE", "WHERE p.project_id = '" & Session("pid").ToString & "' AND ")
                Me.ViewState("NoCharge") = (dtSeries.Select("series_label='No Charge'")(0).ItemArray(2).ToString).Replace("WHERE", "WHERE P.project_id = '" & Session("pid").ToString & "' AND ")
                Me.ViewState("Reimbursable") = (dtSeries.Select("series_label='Reimb. - Expenses'")(0).ItemArray(2).ToString).Replace("WHERE", "WHERE P.project_id = '" & Session("pid").ToString & "' AND ")
                Me.ViewState("NonReimbursable") = (dtSeries.Select("series_label='Non-Reimb. - Expenses'")(0).ItemArray(2).ToString).Replace("WHERE", "WHERE P.project_id = '" & Session("pid").ToString & "' AND ")

                ' Dates and users go in front of the project predicate for all five queries, with
                ' the same trailing-AND joining as in the Hours chart.
                If ((Request(postEventSourceID) IsNot Nothing) AndAlso Request(postEventSourceID).Equals("btnSaveFilters")) OrElse (Me.ViewState("fb_HasSavedFilters") = True) Then
                    If dateRange.FromDate IsNot Nothing AndAlso dateRange.ToDate IsNot Nothing Then
                        If dateRange.FromDate.Value.ToString <> "" AndAlso dateRange.ToDate.Value.ToString <> "" Then
                            Dim sqlFrom As String = AOCulture.gf_ConvertToSystemDate(dateRange.FromDate).ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture)
                            Dim sqlTo As String = AOCulture.gf_ConvertToSystemDate(dateRange.ToDate).ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture)
                            Me.ViewState("Charge") = (Me.ViewState("Charge").ToString).Replace("WHERE", "WHERE TE.Slip_Date BETWEEN '" & sqlFrom & "' AND '" & sqlTo & "' AND ")
                            Me.ViewState("NoCharge") = (Me.ViewState("NoCharge").ToString).Replace("WHERE", "WHERE TE.Slip_Date BETWEEN '" & sqlFrom & "' AND '" & sqlTo & "' AND ")
                            Me.ViewState("UnionQuery") = (Me.ViewState("UnionQuery").ToString).Replace("WHERE", "WHERE TE.Slip_Date BETWEEN '" & sqlFrom & "' AND '" & sqlTo & "' AND ")
                            Me.ViewState("Reimbursable") = (Me.ViewState("Reimbursable").ToString).Replace("WHERE", "WHERE TE.Slip_Date BETWEEN '" & sqlFrom & "' AND '" & sqlTo & "' AND ")
                            Me.ViewState("NonReimbursable") = (Me.ViewState("NonReimbursable").ToString).Replace("WHERE", "WHERE TE.Slip_Date BETWEEN '" & sqlFrom & "' AND '" & sqlTo & "' AND ")

                        End If
                    End If

                    If chkPrincipal.SelectedItem IsNot Nothing Then
                        Dim strpd As String = ""
                        For Each li In chkPrincipal.Items
                            If li.Selected Then
                                If strpd = "" Then
                                    strpd += "'" & Replace(li.Value, "'", "''") & "'"
                                Else
                                    strpd += ",'" & Replace(li.Value, "'", "''") & "'"
                                End If

                            End If
                        Next

                        Me.ViewState("Charge") = (Me.ViewState("Charge").ToString).Replace("WHERE", "WHERE TE.User_ID  IN(" & strpd & " ) AND ")
                        Me.ViewState("NoCharge") = (Me.ViewState("NoCharge").ToString).Replace("WHERE", "WHERE TE.User_ID  IN(" & strpd & " ) AND ")
                        Me.ViewState("UnionQuery") = (Me.ViewState("UnionQuery").ToString).Replace("WHERE", "WHERE TE.User_ID  IN(" & strpd & " ) AND ")
                        Me.ViewState("Reimbursable") = (Me.ViewState("Reimbursable").ToString).Replace("WHERE", "WHERE TE.User_ID  IN(" & strpd & " ) AND ")
                        Me.ViewState("NonReimbursable") = (Me.ViewState("NonReimbursable").ToString).Replace("WHERE", "WHERE TE.User_ID  IN(" & strpd & " ) AND ")

                    End If
                    feesChargeHours.Points.Clear()
                    feesNoChargeHours.Points.Clear()
                    feesNoChargeHours.Points.Clear()
                    feesReimHours.Points.Clear()
                    feesNonReimHours.Points.Clear()
                    ' Removes any series already on the chart before the four fee series are added
                    ' below.
                    preview_chart.Series.Clear()
                End If

                Dim dt As DataTable
                dt = gf_GetDataTable2(Session("cnGlobal"), Me.ViewState("UnionQuery"))
                ' Zero placeholders for all four series keep their months aligned by index,
                ' including series that are not queried.
                For i As Integer = 0 To dt.Rows.Count - 1
                    feesChargeHours.Points.AddXY(dt.Rows(i)("MyMonthName"), New Object() {0})
                    feesNoChargeHours.Points.AddXY(dt.Rows(i)("MyMonthName"), New Object() {0})
                    feesReimHours.Points.AddXY(dt.Rows(i)("MyMonthName"), New Object() {0})
                    feesNonReimHours.Points.AddXY(dt.Rows(i)("MyMonthName"), New Object() {0})

                Next


                ' The charge radio text decides which fee queries run. "Charge" or "All" fills the
                ' charge series and "No-Charge" or "All" the no-charge series. A series not chosen
                ' stays at zero but is still added to the chart and legend. If nothing is selected
                ' in the list, SelectedItem is Nothing and the branch ends in the outer Catch.
                If rdlCharge.SelectedItem.Text = "Charge" OrElse rdlCharge.SelectedItem.Text = "All" Then

                    Dim reader2 = nativeSql.ExecuteSqlReader(Me.ViewState("Charge"))
                    While reader2.Read
                        'Index of expense charge(per employee) in the table(table[0])
                        k = dt.Rows.IndexOf(dt.Select("MyMonthName='" + reader2("MyMonthName") + "'")(0))

                        ' FEES replaces the month's zero, with a currency tooltip at two decimals.
                        feesChargeHours.Points(k).SetValueY(reader2("FEES"))
                        feesChargeHours.Points(k).ToolTip = AOCulture.gf_ApplyCurrencyFormat(reader2("FEES"), 2)


                    End While
                    reader2.Close()
                End If
                If rdlCharge.SelectedItem.Text = "No-Charge" OrElse rdlCharge.SelectedItem.Text = "All" Then
                    Dim reader4 = nativeSql.ExecuteSqlReader(Me.ViewState("NoCharge"))
                    While reader4.Read
                        'Index of expense charge(per employee) in the table(table[0])
                        k = dt.Rows.IndexOf(dt.Select("MyMonthName='" + reader4("MyMonthName") + "'")(0))

                        feesNoChargeHours.Points(k).SetValueY(reader4("FEES"))
                        feesNoChargeHours.Points(k).ToolTip = AOCulture.gf_ApplyCurrencyFormat(reader4("FEES"), 2)


                    End While
                    reader4.Close()
                End If
                ' The same selection rule on the reimbursable list: "Reimb expenses" or "All" runs
                ' the reimbursable query, and "Non-reimb expenses" or "All" runs the
                ' non-reimbursable one.
                If rdlReimbursable.SelectedItem.Text = "Reimb expenses" OrElse rdlReimbursable.SelectedItem.Text = "All" Then
                    Dim reader6 = nativeSql.ExecuteSqlReader(Me.ViewState("Reimbursable"))
                    While reader6.Read
                        'Index of expense charge(per employee) in the table(table[0])
                        k = dt.Rows.IndexOf(dt.Select("MyMonthName='" + reader6("MyMonthName") + "'")(0))

                        feesReimHours.Points(k).SetValueY(reader6("FEES"))
                        feesReimHours.Points(k).ToolTip = AOCulture.gf_ApplyCurrencyFormat(reader6("FEES"), 2)


                    End While
                    reader6.Close()
                End If
                If rdlReimbursable.SelectedItem.Text = "Non-reimb expenses" OrElse rdlReimbursable.SelectedItem.Text = "All" Then
                    Dim reader8 = nativeSql.ExecuteSqlReader(Me.ViewState("NonReimbursable"))
                    While reader8.Read
                        'Index of expense charge(per employee) in the table(table[0])
                        k = dt.Rows.IndexOf(dt.Select("MyMonthName='" + reader8("MyMonthName") + "'")(0))

                        feesNonReimHours.Points(k).SetValueY(reader8("FEES"))
                        feesNonReimHours.Points(k).ToolTip = AOCulture.gf_ApplyCurrencyFormat(reader8("FEES"), 2)


                    End While
                    reader8.Close()
                End If
                preview_chart.Series.Add(feesChargeHours)
                preview_chart.Series.Add(feesNoChargeHours)
                preview_chart.Series.Add(feesReimHours)
                preview_chart.Series.Add(feesNonReimHours)
                preview_chart.ChartAreas("chartArea").AxisX.Title = "Month/Year"
                preview_chart.ChartAreas("chartArea").AxisY.Title = AOCulture.gf_getCurrencySymbol() & " Amount"
                preview_chart.ChartAreas("chartArea").AxisX.MajorGrid.Enabled = False


            ElseIf (flag = "P") Then
                preview_chart.Titles.Add(ddCategory.SelectedItem.Text)

                ' Gross and cost are drawn as columns, and profit as a line computed here from
                ' those two series instead of being queried.
                Dim projectedRevenue, totalCost, budget As New System.Web.UI.DataVisualization.Charting.Series
                projectedRevenue.LegendText = "Gross"
                projectedRevenue.Color = System.Drawing.Color.Green
                projectedRevenue.ChartType = DataVisualization.Charting.SeriesChartType.Column

                totalCost.LegendText = "Cost"
                totalCost.Color = System.Drawing.Color.Red
                totalCost.ChartType = DataVisualization.Charting.SeriesChartType.Column

                budget.LegendText = "Profit"
                budget.Color = System.Drawing.Color.RoyalBlue
                ' The string "5" is converted to the integer border width by implicit conversion,
                ' which sets the profit line's thickness.
                budget.BorderWidth = "5"
                budget.ChartType = DataVisualization.Charting.SeriesChartType.Line

                ' Gross and Cost get the project predicate right away; the union query is kept
                ' unmodified for now.
                Me.ViewState("Gross") = (dtSeries.Select("series_label='Gross'")(0).ItemArray(2).ToString).Replace("WHERE", "WHERE P.project_id = '" & Session("pid").ToString & "' AND ")
                Me.ViewState("Cost") = (dtSeries.Select("series_label='Cost'")(0).ItemArray(2).ToString).Replace("WHERE", "WHERE P.project_id = '" & Session("pid").ToString & "' AND ")
                ' The project is added after the date filters, whose matches it would break.
                Me.ViewState("UnionQuery") = dtSeries.Select("series_label='UnionQuery'")(0).ItemArray(2).ToString

                If ((Request(postEventSourceID) IsNot Nothing) AndAlso Request(postEventSourceID).Equals("btnSaveFilters")) OrElse (Me.ViewState("fb_HasSavedFilters") = True) Then
                    If dateRange.FromDate IsNot Nothing AndAlso dateRange.ToDate IsNot Nothing Then
                        If dateRange.FromDate.Value.ToString <> "" AndAlso dateRange.ToDate.Value.ToString <> "" Then
                            Dim sqlFrom As String = AOCulture.gf_ConvertToSystemDate(dateRange.FromDate).ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture)
                            Dim sqlTo As String = AOCulture.gf_ConvertToSystemDate(dateRange.ToDate).ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture)
                            ' Gross is limited on invoice date and Cost on slip date, so the two
                            ' series in one month can come from different source records.
                            Me.ViewState("Gross") = (Me.ViewState("Gross").ToString).Replace("WHERE", "WHERE I.invoice_date BETWEEN '" & sqlFrom & "' AND '" & sqlTo & "' AND ")
                            Me.ViewState("Cost") = (Me.ViewState("Cost").ToString).Replace("WHERE", "WHERE TE.Slip_Date BETWEEN '" & sqlFrom & "' AND '" & sqlTo & "' AND ")
                            ' The union query needs exact texts with specific spacing: two spaces
                            ' after WHERE for the invoice part, one for the time-entry part. Each
                            ' part gets the date test on its own date column.
                            Me.ViewState("UnionQuery") = (Me.ViewState("UnionQuery").ToString).Replace("WHERE  I.ol_client_id = 1 AND", "WHERE  I.ol_client_id = 1 AND I.invoice_date BETWEEN '" & sqlFrom & "' AND '" & sqlTo & "'  AND ").Replace("WHERE TE.ol_client_id = 1 AND", "WHERE TE.ol_client_id = 1 AND  TE.slip_date BETWEEN '" & sqlFrom & "' AND '" & sqlTo & "' AND ")

                        End If
                    End If
                    ' Excludes the current month by comparing a SQL-built "month-year" string with
                    ' one built from the web server's clock. MONTH() has no leading zero, so month
                    ' 3 of 2024 gives '3-2024' on both sides. The server's clock, not the
                    ' database's, decides which month is current.
                    If chkExcludeThisMonth.Checked Then
                        Me.ViewState("Gross") = (Me.ViewState("Gross").ToString).Replace("WHERE", "WHERE CONVERT(varchar(100), MONTH(I.invoice_date))+'-'+  Convert(varchar(100),YEAR(I.invoice_date))  <> '" & System.DateTime.Now.Month & "-" & System.DateTime.Now.Year & "' AND ")
                        Me.ViewState("Cost") = (Me.ViewState("Cost").ToString).Replace("WHERE", "WHERE CONVERT(varchar(100), MONTH(TE.Slip_Date))+'-'+  Convert(varchar(100),YEAR(TE.Slip_Date))  <> '" & System.DateTime.Now.Month & "-" & System.DateTime.Now.Year & "' AND  ")
                        ' These exact-text replacements for the union query must match the spacing
                        ' used for the date insert above; a spelling change in the stored query
                        ' silently drops the exclusion from the month axis.
                        Me.ViewState("UnionQuery") = (Me.ViewState("UnionQuery").ToString).Replace("WHERE  I.ol_client_id = 1 AND", "WHERE  I.ol_client_id = 1 AND CONVERT(varchar(100), MONTH(I.invoice_date))+'-'+  Convert(varchar(100),YEAR(I.invoice_date))  <> '" & System.DateTime.Now.Month & "-" & System.DateTime.Now.Year & "' AND ").Replace("WHERE TE.ol_client_id = 1 AND", "WHERE TE.ol_client_id = 1 AND CONVERT(varchar(100), MONTH(TE.Slip_date))+'-'+  Convert(varchar(100),YEAR(TE.Slip_Date))  <> '" & System.DateTime.Now.Month & "-" & System.DateTime.Now.Year & "' AND ")

                    End If

                    projectedRevenue.Points.Clear()
                    totalCost.Points.Clear()
                    budget.Points.Clear()
                    preview_chart.Series.Clear()
                End If

                ' Inserted after every WHERE of the union, so the month axis only lists months
                ' with data for this project.
                Me.ViewState("UnionQuery") = (Me.ViewState("UnionQuery").ToString).Replace("WHERE", "WHERE P.project_id = '" & Session("pid").ToString & "' AND  ")
                Dim dt As DataTable
                dt = gf_GetDataTable2(Session("cnGlobal"), Me.ViewState("UnionQuery"))

                ' Zero placeholders for gross, cost and profit at every month keep the three
                ' series aligned by index for the subtraction below.
                For i As Integer = 0 To dt.Rows.Count - 1
                    projectedRevenue.Points.AddXY(dt.Rows(i)("MyMonthName"), New Object() {0})

                    totalCost.Points.AddXY(dt.Rows(i)("MyMonthName"), New Object() {0})
                    budget.Points.AddXY(dt.Rows(i)("MyMonthName"), New Object() {0})

                Next


                Dim reader2 = nativeSql.ExecuteSqlReader(Me.ViewState("Gross"))
                While reader2.Read
                    'Index of Revenue(per employee) in the table(table[0])
                    k = dt.Rows.IndexOf(dt.Select("MyMonthName='" + reader2("MyMonthName") + "'")(0))

                    ' MyRevenue replaces the month's zero in the gross series.
                    projectedRevenue.Points(k).SetValueY(reader2("MyRevenue"))


                    projectedRevenue.Points(k).ToolTip = AOCulture.gf_ApplyCurrencyFormat(reader2("MyRevenue"), 2)



                End While
                reader2.Close()

                Dim reader4 = nativeSql.ExecuteSqlReader(Me.ViewState("Cost"))
                While reader4.Read
                    'Index of totalCost(per employee) in the table(table[0])
                    k = dt.Rows.IndexOf(dt.Select("MyMonthName='" + reader4("MyMonthName") + "'")(0))

                    ' TOTALCOST replaces the month's zero in the cost series.
                    totalCost.Points(k).SetValueY(reader4("TOTALCOST"))
                    totalCost.Points(k).ToolTip = AOCulture.gf_ApplyCurrencyFormat(reader4("TOTALCOST"), 2)

                End While
                reader4.Close()

                'Index of budget(per employee) in the table(table[0])

                For i As Integer = 0 To dt.Rows.Count - 1

                    ' Profit is gross minus cost at the same index. For example, gross 5000 and
                    ' cost 3200 give 1800, and a month with cost but no invoices gives a negative
                    ' value.
                    budget.Points(i).SetValueY(projectedRevenue.Points(i).YValues(0) - totalCost.Points(i).YValues(0))
                    budget.Points(i).ToolTip = AOCulture.gf_ApplyCurrencyFormat(projectedRevenue.Points(i).YValues(0) - totalCost.Points(i).YValues(0), 2)
                Next


                preview_chart.Series.Add(projectedRevenue)
                preview_chart.Series.Add(totalCost)
                preview_chart.Series.Add(budget)
                preview_chart.ChartAreas("chartArea").AxisX.Title = "Month/Year"
                preview_chart.ChartAreas("chartArea").AxisY.Title = AOCulture.gf_getCurrencySymbol() & " Amount"
                preview_chart.ChartAreas("chartArea").AxisX.MajorGrid.Enabled = False


            ElseIf flag = "PT" Then
                ' Two stacked series with one bar per month: ordinary payments and retainer
                ' payments.
                Dim payments, retainerPayments As New System.Web.UI.DataVisualization.Charting.Series
                payments.LegendText = "Payments"
                payments.ChartType = DataVisualization.Charting.SeriesChartType.StackedColumn
                payments.Color = System.Drawing.ColorTranslator.FromHtml("#6DB041")


                retainerPayments.LegendText = "Retainer Payments"
                retainerPayments.ChartType = DataVisualization.Charting.SeriesChartType.StackedColumn
                retainerPayments.Color = System.Drawing.ColorTranslator.FromHtml("#96C440")

                ' All three queries get the project predicate first, and later filters go in front
                ' of it.
                Me.ViewState("FullQuery_Payments") = (dtSeries.Select("series_label='Payments'")(0).ItemArray(2).ToString).Replace("WHERE", "WHERE P.project_id = '" & Session("pid").ToString & "' AND ")
                Me.ViewState("FullQuery_Retainer") = (dtSeries.Select("series_label='Retainer Payments'")(0).ItemArray(2).ToString).Replace("WHERE", "WHERE P.project_id = '" & Session("pid").ToString & "' AND ")
                Me.ViewState("Unionquery") = (dtSeries.Select("series_label='UnionQuery'")(0).ItemArray(2).ToString).Replace("WHERE", "WHERE P.project_id = '" & Session("pid").ToString & "' AND ")

                If ((Request(postEventSourceID) IsNot Nothing) AndAlso Request(postEventSourceID).Equals("btnSaveFilters")) OrElse (Me.ViewState("fb_HasSavedFilters") = True) Then
                    If dateRange.FromDate IsNot Nothing AndAlso dateRange.ToDate IsNot Nothing Then
                        ' Here the check is on the date values themselves, not on Value as in the
                        ' other branches.
                        If dateRange.FromDate.ToString <> "" AndAlso dateRange.ToDate.ToString <> "" Then
                            Dim sqlFrom As String = AOCulture.gf_ConvertToSystemDate(dateRange.FromDate).ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture)
                            Dim sqlTo As String = AOCulture.gf_ConvertToSystemDate(dateRange.ToDate).ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture)
                            Me.ViewState("FullQuery_Payments") = (Me.ViewState("FullQuery_Payments").ToString).Replace("WHERE", "WHERE T.transaction_date BETWEEN '" & sqlFrom & "' AND '" & sqlTo & "' AND ")
                            Me.ViewState("FullQuery_Retainer") = (Me.ViewState("FullQuery_Retainer").ToString).Replace("WHERE", "WHERE T.transaction_date BETWEEN '" & sqlFrom & "' AND '" & sqlTo & "' AND ")
                            ' Payment dates are limited on T.transaction_date in all three
                            ' queries, including the month axis.
                            Me.ViewState("Unionquery") = (Me.ViewState("Unionquery").ToString).Replace("WHERE", "WHERE T.transaction_date BETWEEN '" & sqlFrom & "' AND '" & sqlTo & "' AND ")
                        End If
                    End If
                    If chkExcludeThisMonth.Checked Then
                        ' The same month-year string test as the Profitability chart, on
                        ' transaction dates.
                        Me.ViewState("FullQuery_Payments") = (Me.ViewState("FullQuery_Payments").ToString).Replace("WHERE", "WHERE CONVERT(varchar(100), MONTH(T.transaction_date))+'-'+  Convert(varchar(100),YEAR(T.transaction_date))  <> '" & System.DateTime.Now.Month & "-" & System.DateTime.Now.Year & "' AND ")
                        Me.ViewState("FullQuery_Retainer") = (Me.ViewState("FullQuery_Retainer").ToString).Replace("WHERE", "WHERE CONVERT(varchar(100), MONTH(T.transaction_date))+'-'+  Convert(varchar(100),YEAR(T.transaction_date))  <> '" & System.DateTime.Now.Month & "-" & System.DateTime.Now.Year & "' AND ")
                        Me.ViewState("Unionquery") = (Me.ViewState("Unionquery").ToString).Replace("WHERE", "WHERE CONVERT(varchar(100), MONTH(T.transaction_date))+'-'+  Convert(varchar(100),YEAR(T.transaction_date))  <> '" & System.DateTime.Now.Month & "-" & System.DateTime.Now.Year & "' AND ")

                    End If
                    ' Here the ticked items' text, the displayed user name, is quoted and matched
                    ' against P.department. The other charts use the item value against a user id.
                    If chkPrincipal.SelectedItem IsNot Nothing Then
                        Dim strpd As String = ""
                        For Each li In chkPrincipal.Items
                            If li.Selected Then
                                If strpd = "" Then
                                    strpd += "'" & Replace(li.ToString, "'", "''") & "'"
                                Else
                                    strpd += ",'" & Replace(li.ToString, "'", "''") & "'"
                                End If
                            End If
                        Next
                        Me.ViewState("FullQuery_Payments") = (Me.ViewState("FullQuery_Payments").ToString).Replace("WHERE", "WHERE  P.department  IN(" & strpd & " ) AND ")
                        Me.ViewState("FullQuery_Retainer") = (Me.ViewState("FullQuery_Retainer").ToString).Replace("WHERE", "WHERE  P.department  IN(" & strpd & " ) AND ")
                        Me.ViewState("Unionquery") = (Me.ViewState("Unionquery").ToString).Replace("WHERE", "WHERE  P.department  IN(" & strpd & " ) AND ")
                    End If

                    ' Removes any series already on the chart before the payment series are added.
                    payments.Points.Clear()
                    retainerPayments.Points.Clear()
                    preview_chart.Series.Clear()
                Else
                    ' With no saved or posted filters, payments are limited to the span from one
                    ' year before today through today, both inclusive. The limit is added only
                    ' where the stored SQL contains the exact two-space "WHERE  T.ol_client_id =
                    ' 1" text.
                    Dim sqlYearAgo As String = DateAdd(DateInterval.Year, -1, Today).ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture)
                    Dim sqlToday As String = Today.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture)
                    Me.ViewState("FullQuery_Payments") = (Me.ViewState("FullQuery_Payments").ToString).Replace("WHERE  T.ol_client_id = 1", "WHERE  T.ol_client_id = 1 AND T.transaction_date BETWEEN '" & sqlYearAgo & "' AND '" & sqlToday & "' ")
                    Me.ViewState("FullQuery_Retainer") = (Me.ViewState("FullQuery_Retainer").ToString).Replace("WHERE  T.ol_client_id = 1", "WHERE  T.ol_client_id = 1 AND T.transaction_date BETWEEN '" & sqlYearAgo & "' AND '" & sqlToday & "' ")
                    Me.ViewState("Unionquery") = (Me.ViewState("Unionquery").ToString).Replace("WHERE  T.ol_client_id = 1", "WHERE  T.ol_client_id = 1 AND T.transaction_date BETWEEN '" & sqlYearAgo & "' AND '" & sqlToday & "' ")


                End If

                Dim dt As DataTable
                ' Month categories for the X axis, already restricted by the same filters as the
                ' two series queries.
                dt = gf_GetDataTable2(Session("cnGlobal"), Me.ViewState("Unionquery"))
                'Prepopulate data
                Dim readerPayement As SqlClient.SqlDataReader
                If Not Me.ViewState("FullQuery_Payments") Is Nothing Then
                    readerPayement = nativeSql.ExecuteSqlReader(Me.ViewState("FullQuery_Payments"))
                End If
                ' Zero placeholders for both stacked series at every month.
                For i As Integer = 0 To dt.Rows.Count - 1

                    payments.Points.AddXY(dt.Rows(i)("MyMonthName"), New Object() {0})
                    retainerPayments.Points.AddXY(dt.Rows(i)("MyMonthName"), New Object() {0})

                Next
                While readerPayement.Read
                    'Index of expense charge(per employee) in the table(table[0])
                    k = dt.Rows.IndexOf(dt.Select("MyMonthName='" + readerPayement("MyMonthName") + "'")(0))

                    ' The payment amount replaces the month's zero.
                    payments.Points(k).SetValueY(readerPayement("amount"))
                    ' The tooltip is formatted from the stored Y value, which already holds the
                    ' amount as a number.
                    payments.Points(k).ToolTip = AOCulture.gf_ApplyCurrencyFormat(payments.Points(k).YValues(0), 2)


                End While
                readerPayement.Close()

                Dim readerRetainer As SqlClient.SqlDataReader
                If Not Me.ViewState("FullQuery_Retainer") Is Nothing Then
                    readerRetainer = nativeSql.ExecuteSqlReader(Me.ViewState("FullQuery_Retainer"))
                End If
                While readerRetainer.Read
                    'Index of totalCost(per employee) in the table(table[0])
                    k = dt.Rows.IndexOf(dt.Select("MyMonthName='" + readerRetainer("MyMonthName") + "'")(0))

                    ' The retainer amount replaces the zero; the tooltip below is formatted from
                    ' the stored value in the same way.
                    retainerPayments.Points(k).SetValueY(readerRetainer("amount"))

                    retainerPayments.Points(k).ToolTip = AOCulture.gf_ApplyCurrencyFormat(retainerPayments.Points(k).YValues(0), 2)

                End While
                readerRetainer.Close()

                preview_chart.Series.Add(payments)
                preview_chart.Series.Add(retainerPayments)
                preview_chart.ChartAreas("chartArea").AxisX.Title = "Month/Year"
                preview_chart.ChartAreas("chartArea").AxisY.Title = AOCulture.gf_getCurrencySymbol() & " Payments"
                preview_chart.ChartAreas("chartArea").AxisX.MajorGrid.Enabled = False

                If Not readerPayement Is Nothing Then
                    readerPayement.Close()
                End If

                If Not readerRetainer Is Nothing Then
                    readerRetainer.Close()
                End If
            Else
                ' Reached for the "A" flag (Accounts Receivable) and any other unmatched flag. It
                ' draws invoice aging in four fixed day buckets.
                preview_chart.Titles.Add(ddCategory.SelectedItem.Text)

                Dim current, thirdtysixty, sixtyninety, nintyUp As New System.Web.UI.DataVisualization.Charting.Series


                current.LegendText = "0-30"
                current.Color = System.Drawing.Color.Green


                thirdtysixty.LegendText = "31-60"
                thirdtysixty.Color = System.Drawing.Color.Blue

                sixtyninety.LegendText = "61-90"
                sixtyninety.Color = System.Drawing.Color.SandyBrown

                nintyUp.LegendText = ">90"
                nintyUp.Color = System.Drawing.Color.Red

                ' The four bucket names are the X categories, in fixed order; the point indexes 0
                ' to 3 used below depend on it.
                Dim lst As New ArrayList
                lst.Add("0-30")
                lst.Add("31-60")
                lst.Add("61-90")
                lst.Add(">90")

                ' Every series gets a zero at all four buckets, so each bucket shows one colored
                ' bar with a value and zeros from the other series.
                For i As Integer = 0 To lst.Count - 1
                    current.Points.AddXY(lst(i), New Object() {0})
                    thirdtysixty.Points.AddXY(lst(i), New Object() {0})
                    sixtyninety.Points.AddXY(lst(i), New Object() {0})
                    nintyUp.Points.AddXY(lst(i), New Object() {0})

                Next

                ' The project predicate is inserted after each WHERE with no trailing space, so
                ' the stored text must have whitespace after WHERE for the clause to stay valid.
                ' No date, user or month filters apply to aging.
                Dim reader2 = nativeSql.ExecuteSqlReader(dtSeries.Select("series_label='Current'")(0).ItemArray(2).ToString.Replace("WHERE", "WHERE P.project_id = '" & Session("pid").ToString & "' AND"))

                While reader2.Read

                    ' Only point 0 of this series is set; if the query returns several rows, the
                    ' last TOTAL read is the one kept.
                    current.Points(0).SetValueY(reader2("TOTAL"))


                    current.Points(0).ToolTip = AOCulture.gf_ApplyCurrencyFormat(reader2("TOTAL"), 2)

                End While
                reader2.Close()

                Dim reader4 = nativeSql.ExecuteSqlReader(dtSeries.Select("series_label='31-60'")(0).ItemArray(2).ToString.Replace("WHERE", "WHERE P.project_id = '" & Session("pid").ToString & "' AND"))
                While reader4.Read

                    ' The 31-60 series sets only point 1, its own bucket.
                    thirdtysixty.Points(1).SetValueY(reader4("TOTAL"))


                    thirdtysixty.Points(1).ToolTip = AOCulture.gf_ApplyCurrencyFormat(reader4("TOTAL"), 2)

                End While
                reader4.Close()

                Dim reader6 = nativeSql.ExecuteSqlReader(dtSeries.Select("series_label='61-90'")(0).ItemArray(2).ToString.Replace("WHERE", "WHERE P.project_id = '" & Session("pid").ToString & "' AND"))
                While reader6.Read

                    ' The 61-90 series sets only point 2.
                    sixtyninety.Points(2).SetValueY(reader6("TOTAL"))


                    sixtyninety.Points(2).ToolTip = AOCulture.gf_ApplyCurrencyFormat(reader6("TOTAL"), 2)

                End While
                reader6.Close()

                Dim reader8 = nativeSql.ExecuteSqlReader(dtSeries.Select("series_label='>90'")(0).ItemArray(2).ToString.Replace("WHERE", "WHERE P.project_id = '" & Session("pid").ToString & "' AND"))
                While reader8.Read

                    ' The over-90 series sets only point 3.
                    nintyUp.Points(3).SetValueY(reader8("TOTAL"))


                    nintyUp.Points(3).ToolTip = AOCulture.gf_ApplyCurrencyFormat(reader8("TOTAL"), 2)

                End While
                reader8.Close()

                preview_chart.Series.Add(current)
                preview_chart.Series.Add(thirdtysixty)
                preview_chart.Series.Add(sixtyninety)
                preview_chart.Series.Add(nintyUp)

                ' This chart's X axis is age in days rather than month, while the Y title still
                ' reads as invoiced amount.
                preview_chart.ChartAreas("chartArea").AxisX.Title = "Age (Days)"
                preview_chart.ChartAreas("chartArea").AxisY.Title = AOCulture.gf_getCurrencySymbol() & " Invoiced"
                preview_chart.ChartAreas("chartArea").AxisX.MajorGrid.Enabled = False

            End If

        Catch ex As Exception
            ' Errors are traced, not shown. The page still renders preview_chart with whatever
            ' titles and series were added before the failure.
            System.Diagnostics.Trace.TraceError("Project chart: " & ex.ToString())
        End Try

    End Sub

    ''' <summary>
    ''' Draws a footer on the rendered chart image: the project number and name at the lower left,
    ''' and the print time at the lower right.
    ''' </summary>
    Protected Sub preview_chart_PostPaint(sender As Object, e As System.Web.UI.DataVisualization.Charting.ChartPaintEventArgs)
        '6/20/2016 added date
        Try
            ' PostPaint fires for many chart elements; drawing only when the element is the whole
            ' chart puts the footer on the image once.
            If TypeOf e.ChartElement Is DataVisualization.Charting.Chart Then
                ' Abbreviated month, day, year and a 12-hour time with an AM/PM designator,
                ' formatted with the current culture.
                Dim date_printed_string As String = "Printed on : " + System.DateTime.Now.ToString("MMM d, yyyy @ h:mm tt")
                ' The footer sits 20 pixels above the bottom edge and starts 98 pixels from the
                ' left.
                e.ChartGraphics.Graphics.DrawString("Project:" & Session("pnum") & ":" & Session("pname"), System.Drawing.SystemFonts.DefaultFont, System.Drawing.Brushes.Black, 98, e.Chart.Height.Value - 20)
                ' The measured text width is subtracted from the chart width, so the timestamp
                ' ends at the right edge whatever its length.
                e.ChartGraphics.Graphics.DrawString(date_printed_string, System.Drawing.SystemFonts.DefaultFont, System.Drawing.Brushes.Black, e.Chart.Width.Value - e.ChartGraphics.Graphics.MeasureString(date_printed_string, System.Drawing.SystemFonts.DefaultFont).Width, e.Chart.Height.Value - 20)
            End If
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Gathers the filter state, mostly from hidden fields set by client script, into a
    ''' ChartFilters object and saves it for the current user and chart. The chart for this postback
    ''' has already been redrawn in Page_Load.
    ''' </summary>
    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSaveFilters.Click

        Dim objchaartFilters As New ChartFilters

        ' An empty hidden value leaves chargeStatus unset on the object. A non-empty, non-numeric
        ' value makes CInt throw, and this handler has no catch.
        If hdnChargeStatus.Value <> "" Then
            objchaartFilters.chargeStatus = CInt(hdnChargeStatus.Value)
        End If



        ' Each save creates a new filter id.
        objchaartFilters.chart_filter_id = Guid.NewGuid
        ' Guid.Parse throws if the session user id or the selected chart value is not a GUID.
        objchaartFilters.user_id = Guid.Parse(Session("gs_user_id").ToString)
        objchaartFilters.chart_id = Guid.Parse(ddCategory.SelectedValue)

        If hdnDateFrom.Value <> "" Then

            ' The posted text is converted from the user's culture to a system date before CDate.
            objchaartFilters.datefrom = CDate(AOCulture.gf_ConvertToSystemDate(hdnDateFrom.Value))

        Else

            ' An uninitialized Nullable(Of Date) has no value, so an empty posted date is stored
            ' as no date rather than a default date.
            Dim dateFrom As Nullable(Of Date)
            objchaartFilters.datefrom = dateFrom

        End If


        If hdnDateTo.Value <> "" Then

            objchaartFilters.dateto = CDate(AOCulture.gf_ConvertToSystemDate(hdnDateTo.Value))

        Else

            Dim dateTo As Nullable(Of Date)
            objchaartFilters.dateto = dateTo

        End If
        ' The date boxes are set from the hidden fields, so the page re-renders with the dates
        ' just saved.
        CType(dateRange.FindControl("txtfromdate"), TextBox).Text = hdnDateFrom.Value
        CType(dateRange.FindControl("txttodate"), TextBox).Text = hdnDateTo.Value
        Dim selitem As String = ""
        ' Ticked user ids are joined with commas and no quoting, the format fp_LoadFilterData
        ' splits when restoring.
        For i As Integer = 0 To chkPrincipal.Items.Count - 1
            If chkPrincipal.Items(i).Selected Then
                If selitem = "" Then
                    selitem += chkPrincipal.Items(i).Value
                Else
                    selitem += "," + chkPrincipal.Items(i).Value
                End If
            End If
        Next


        ' With no user ticked, employee is left unset instead of being given an empty string.
        If (selitem <> "") Then
            objchaartFilters.employee = selitem
        End If
        objchaartFilters.formName = "Project Charts"

        ' The comparison ignores case, so "true" and "True" both store 1; any other value stores
        ' 0.
        If hdnExclude.Value.ToUpper = "TRUE" Then
            objchaartFilters.flagExcludeCurMonth = 1
        Else
            objchaartFilters.flagExcludeCurMonth = 0
        End If
        If hdnReimbStatus.Value <> "" Then
            objchaartFilters.reimbStatus = CInt(hdnReimbStatus.Value)
        End If
        objchaartFilters.ol_client_id = CInt(Session("gs_ol_client"))

        ' The range dropdown value is stored as it stands. On load a named range is recomputed to
        ' dates, while Custom or -None- fall back to the stored dates.
        objchaartFilters.filterRange = CType(dateRange.FindControl("ddlrange"), DropDownList).SelectedItem.Value
        ' The user id and chart id are passed again as strings, alongside the values already set
        ' on the object.
        objchaartFilters.saveChartFilters(Session("gs_user_id").ToString, ddCategory.SelectedValue)

    End Sub
End Class
