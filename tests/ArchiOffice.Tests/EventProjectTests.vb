Imports System.Text.RegularExpressions

''' <summary>Event Details: the project picked in the name list is the event's project; the attendee grid names the attendees.</summary>
<Collection("WebApp")>
Public Class EventProjectTests
    Private ReadOnly _f As WebAppFixture

    Public Sub New(f As WebAppFixture)
        _f = f
    End Sub

    ''' <summary>A new event whose project is picked in the name list (its change posts the page back), then saved.</summary>
    Private Function SaveWithNamePicked(title As String) As Integer
        ' Logging in and opening the Dashboard first means the calendar pages below are requested
        ' inside a signed-in session.
        Dim b = New Browser(_f).Login("Admin", "Admin", NameOf(EventProjectTests)).Get("Main/Dashboard.aspx")
        ' The project's id is read as text because it is posted as the value of the name list.
        Dim project As String = _f.Scalar("SELECT project_id FROM project WHERE project_number = 'P-1001'").ToString()
        b.Get("Cal/CalendarDetailView.aspx?Page=Calendar").Get("Cal/EventDetails.aspx?Page=Calendar")
        ' Setting __EVENTTARGET to ddProjectName repeats the list's own postback. The save below
        ' posts no ddProjectName field, so the project can only come from this earlier pick.
        b.Submit("Cal/EventDetails.aspx?Page=Calendar", "__EVENTTARGET=ddProjectName", "ddProjectName=" & project)
        b.Submit("Cal/EventDetails.aspx?Page=Calendar", "__EVENTTARGET=lnkSave", "txtEventID=" & title, "txtDate=05/06/2030",
                 "txtStartTime=09:00 AM", "txtEndTime=10:00 AM", "txtHrs=1.00")
        ' The page HTML is the failure message, so a non-200 save shows what the server returned.
        Assert.True(b.Status = 200, b.Html)
        ' The event is found by its name, so each caller passes a title of its own to find the row
        ' this save wrote.
        Return CInt(_f.Scalar("SELECT event_id FROM event WHERE name = @p0", title))
    End Function

    <Fact>
    Public Sub EventDetails_ProjectPickedInTheNameList_IsTheEventsProject()
        Dim id = SaveWithNamePicked("Name list pick")
        Assert.Equal(_f.Scalar("SELECT project_id FROM project WHERE project_number = 'P-1001'"), _f.Scalar("SELECT project_id FROM event WHERE event_id = @p0", id))
    End Sub

    <Fact>
    Public Sub EventDetails_SavedEvent_AttendeeGridShowsTheUsersName()
        Dim id = SaveWithNamePicked("Attendee names")
        ' A fresh browser reopens the stored event by pEventID, so the grid reflects what was
        ' saved rather than the save's response.
        Dim b = New Browser(_f).Login("Admin", "Admin", NameOf(EventProjectTests)).Get("Cal/EventDetails.aspx?Page=Calendar&pEventID=" & id)
        ' The match takes the whole input tag whose markup contains txtclc_user_name, so its value
        ' attribute can be checked next.
        Dim box = Regex.Match(b.Html, "<input[^>]*txtclc_user_name[^>]*>")
        Assert.True(box.Success, b.Html)
        Assert.Contains("value=""Admin""", box.Value)
    End Sub
End Class
