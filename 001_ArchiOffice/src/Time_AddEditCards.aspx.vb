' Drives week navigation and the day headings on a time-card entry page. The two button handlers
' each set the week through fp_SetTimeCardWeek, then call setSeletctedDate, then rerun the one-day
' handler. fp_SetWeekDayHeadings fills seven date and weekday labels from ViewState("TEWeek"). It
' then picks the column for the client's current weekday and stores it in HiddenContextDayDate as
' date, "*", div id.
Partial Public Class Time1
    Inherits System.Web.UI.Page
#Region "Variable Declaration"

#End Region

    Protected Sub cmdNextWeek_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles cmdNextWeek.Click
        fp_SetTimeCardWeek(True, False, True)
        setSeletctedDate()
        ' This runs last, after the week and selected date are set, and it passes Nothing for both
        ' sender and event args.
        cmdOneDay_Click(Nothing, Nothing)
    End Sub

    Protected Sub cmdThisWeek_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles cmdThisWeek.Click
        ' The week start in session is reset to today's client date before the week is
        ' recalculated.
        Session("TEWeekBegin") = Session("ClientDate").Date ' Reset Time Card Back Week At Top
        fp_SetTimeCardWeek(False, True, True)
        setSeletctedDate()
        cmdOneDay_Click(Nothing, Nothing)
    End Sub
#Region "Date Label Setting"
    Private Sub fp_SetWeekDayHeadings()
        Try
            Sun_Date.Text = Me.ViewState("TEWeek")

            ' This starts as "Sun_Div1" only when the client's three-letter weekday, such as
            ' "SUN", appears in this control's ID; otherwise it stays empty unless a column
            ' matches below.
            Dim sunDayDivId As String = If(Sun_Date.ID.ToUpper().Contains(Session("ClientDate").DayOfWeek.ToString.Substring(0, 3).ToUpper()), "Sun_Div1", "")

            lblSunday.Text = CType(CDate(Sun_Date.Text).DayOfWeek, DayOfWeek).ToString
            ' Each later column adds 1 to 6 days to the week start, and each weekday label is read
            ' back from that column's parsed text.
            Mon_Date.Text = (DateAdd(DateInterval.Day, 1, CType(Me.ViewState("TEWeek"), Date)))
            lblMonday.Text = CType(CDate(Mon_Date.Text).DayOfWeek, DayOfWeek).ToString
            Tue_Date.Text = (DateAdd(DateInterval.Day, 2, CType(Me.ViewState("TEWeek"), Date)))
            lblTuesday.Text = CType(CDate(Tue_Date.Text).DayOfWeek, DayOfWeek).ToString
            Wed_Date.Text = (DateAdd(DateInterval.Day, 3, CType(Me.ViewState("TEWeek"), Date)))
            lblWednesday.Text = CType(CDate(Wed_Date.Text).DayOfWeek, DayOfWeek).ToString
            Thu_Date.Text = (DateAdd(DateInterval.Day, 4, CType(Me.ViewState("TEWeek"), Date)))
            lblThursday.Text = CType(CDate(Thu_Date.Text).DayOfWeek, DayOfWeek).ToString
            Fri_Date.Text = (DateAdd(DateInterval.Day, 5, CType(Me.ViewState("TEWeek"), Date)))
            lblFriday.Text = CType(CDate(Fri_Date.Text).DayOfWeek, DayOfWeek).ToString
            Sat_Date.Text = (DateAdd(DateInterval.Day, 6, CType(Me.ViewState("TEWeek"), Date)))
            lblSaturday.Text = CType(CDate(Sat_Date.Text).DayOfWeek, DayOfWeek).ToString
            Dim dt As Date
            Dim dfClients As Date
            If (CType(Me.ViewState("TEWeek"), Date) <> CType(Me.ViewState("StartOfWeekToday"), Date)) Then
                ' This keeps today's weekday offset in the displayed week. For example, if today's
                ' week starts on Sunday and the client date is Wednesday, the offset is 3 days, so
                ' a displayed week starting the next Sunday gives the next Wednesday.
                dfClients = DateAdd(DateInterval.Day, Math.Abs((CType(Me.ViewState("StartOfWeekToday"), Date) - CDate(Session("ClientDate")).Date).Days), CType(Me.ViewState("TEWeek"), Date))
            Else
                dfClients = Session("ClientDate").Date
            End If
            ' The first column whose text equals dfClients sets the div id and dt. If no column
            ' matches, dt keeps its default Date value.
            If Sun_Date.Text = dfClients.Date.ToShortDateString Then
                sunDayDivId = "Sun_Div1"
                Date.TryParse(Sun_Date.Text, dt)
            ElseIf Mon_Date.Text = dfClients.Date.ToShortDateString Then
                sunDayDivId = "Mon_Div1"
                Date.TryParse(Mon_Date.Text, dt)
            ElseIf Tue_Date.Text = dfClients.Date.ToShortDateString Then
                sunDayDivId = "Tue_Div1"
                Date.TryParse(Tue_Date.Text, dt)
            ElseIf Wed_Date.Text = dfClients.Date.ToShortDateString Then
                sunDayDivId = "Wed_Div1"
                Date.TryParse(Wed_Date.Text, dt)
            ElseIf Thu_Date.Text = dfClients.Date.ToShortDateString Then
                sunDayDivId = "Thu_Div1"
                Date.TryParse(Thu_Date.Text, dt)
            ElseIf Fri_Date.Text = dfClients.Date.ToShortDateString Then
                sunDayDivId = "Fri_Div1"
                Date.TryParse(Fri_Date.Text, dt)
            ElseIf Sat_Date.Text = dfClients.Date.ToShortDateString Then
                sunDayDivId = "Sat_Div1"
                Date.TryParse(Sat_Date.Text, dt)
            End If
            ' On a postback that already holds a "Div" value, the day the user chose is kept.
            If Not (String.IsNullOrEmpty(HiddenContextDayDate.Value)) AndAlso (HiddenContextDayDate.Value.Contains("Div")) AndAlso (IsPostBack) Then

            Else
                HiddenContextDayDate.Value = AOCulture.gf_ApplyDateFormat(dt.ToShortDateString) & "*" & sunDayDivId
            End If
            ' The culture formatting comes only after the text comparisons above, which compare
            ' against ToShortDateString output.
            AOCulture.gf_ApplyFormat(AOCulture.Format.Date, Sun_Date, Mon_Date, Tue_Date, Wed_Date, Thu_Date, Fri_Date, Sat_Date)
        Catch ex As Exception
        End Try
    End Sub
#End Region

End Class
