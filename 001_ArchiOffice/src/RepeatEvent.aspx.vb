Imports System.Web.UI

''' <summary>
''' The repeat dialog of an event (Cal/RepeatEvent.aspx), opened by the Repeat link of the event's
''' details (EventDetails, OpenRepeatEventPopUpWindow) with the event's date, start and end times, id
''' and series (event_recurrence_id, empty while the event does not repeat). It saves the pattern,
''' every so many days or weeks for a number of occurrences or up to an end date, as the series'
''' event_recurrence row (clsEvents.InsertRecurrenceEntry) and makes the further occurrences as
''' events of that series (clsEvents.GenerateEventOcurrences2). A new pattern for an event that
''' already repeats replaces the series' other events; an unchanged one saves nothing.
''' </summary>
Partial Public Class RepeatEvent
    Inherits Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Session("ID") <> Session.SessionID Then
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        If Not IsPostBack Then txtEndBy.Text = Request.QueryString("pDate") & ""
    End Sub

    Private Sub lnkOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkOk.Click
        Dim eventID As Integer = CInt(Val(Request.QueryString("pEventID")))
        Dim day As Date = AOCulture.gf_ConvertToSystemDate(Request.QueryString("pDate") & "").Date
        Dim startTime, endTime As Date
        Date.TryParse(Request.QueryString("pStart") & "", startTime)
        Date.TryParse(Request.QueryString("pEnd") & "", endTime)
        Dim start As Date = day.Add(startTime.TimeOfDay)
        Dim finish As Date = day.Add(endTime.TimeOfDay)

        ' Weekly repeats on the event's weekday every so many weeks (days_of_week marks it, Sunday first).
        Dim every As Integer = Math.Max(1, CInt(Val(txtFrequency.Text)))
        Dim stepDays As Integer = If(ddPattern.SelectedValue = "Weekly", 7 * every, every)
        Dim rangeType As Integer = If(rdoEndBy.Checked, 3, 2)
        Dim occurrences As Integer
        If rangeType = 3 Then
            occurrences = (AOCulture.gf_ConvertToSystemDate(txtEndBy.Text).Date - day).Days \ stepDays + 1
        Else
            occurrences = CInt(Val(txtOccurrences.Text))
        End If
        If occurrences < 2 Then
            lblMessage.Text = "The event has to occur more than once: enter the occurrences or an end date after the event's date."
            Exit Sub
        End If
        Dim lastStart As Date = start.AddDays(stepDays * (occurrences - 1))
        Dim daysOfWeek As String = New String("0"c, 7).Remove(Weekday(day) - 1, 1).Insert(Weekday(day) - 1, "1")

        Dim series As String = Request.QueryString("pRecurrenceID") & ""
        Dim changed As String = series
        Dim newSeries As String = ""
        Dim events As New clsEvents
        If events.InsertRecurrenceEntry(ddPattern.SelectedValue, CStr(every), "1", daysOfWeek, "", start.ToString(), lastStart.ToString(), CStr(rangeType),
                                        CStr(occurrences), lastStart.ToString(), newSeries, Request.QueryString("pStart") & "", Request.QueryString("pEnd") & "", , , changed) Then
            Dim data As New SQLNative
            If series <> "" Then
                ' The old series' other events and its pattern make way for the new series.
                For Each statement In {"DELETE FROM event_attendee WHERE event_id IN (SELECT event_id FROM event WHERE event_recurrence_id = @series AND event_id <> @event_id)",
                                 "DELETE FROM event WHERE event_recurrence_id = @series AND event_id <> @event_id",
                                 "DELETE FROM event_recurrence WHERE event_recurrence_id = @series"}
                    data.AddParameter("@series", SqlDbType.UniqueIdentifier, New Guid(series))
                    data.AddParameter("@event_id", SqlDbType.Int, eventID)
                    data.ExecuteSql(statement)
                Next
            End If
            events.GenerateEventOcurrences2(eventID, newSeries, occurrences - 1, stepDays, rangeType, start.ToString(), finish.ToString())
            data.AddParameter("@series", SqlDbType.UniqueIdentifier, New Guid(newSeries))
            data.ExecuteSql("UPDATE event SET flag_repeating_event = 1, event_date = start_datetime WHERE event_recurrence_id = @series")
        ElseIf changed = "Ask" Then
            lblMessage.Text = "Events of this series are synchronized with Outlook: their pattern cannot be changed here."
            Exit Sub
        ElseIf changed <> "" OrElse series = "" Then
            lblMessage.Text = "The repeat pattern could not be saved."
            Exit Sub
        End If
        ' The event's page shows the event again, now of its series.
        ClientScript.RegisterStartupScript(Me.GetType(), "close", "if (window.opener) window.opener.parent.location = '../Cal/CalendarDetailView.aspx?SelectedTab=EventDetails&pEventID=" & eventID & "&Page=Calendar'; window.close();", True)
    End Sub
End Class
