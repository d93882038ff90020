''' <summary>Events ticked for Outlook sync on Event Details are the events the sync is offered (flag_for_search = 1).</summary>
<Collection("WebApp")>
Public Class CalendarSyncTests
    ''' <summary>
    ''' Shared fixture from the "WebApp" collection, which supplies the Browser, the Scalar database
    ''' queries and AdminID.
    ''' </summary>
    Private ReadOnly _f As WebAppFixture

    Public Sub New(f As WebAppFixture)
        _f = f
    End Sub

    <Fact>
    Public Sub EventDetails_TickedForOutlook_NewOrEdited_IsMarkedForTheSync()
        Dim b = New Browser(_f).Login("Admin", "Admin", NameOf(CalendarSyncTests)).Get("Main/Dashboard.aspx")
        Dim project As String = _f.Scalar("SELECT project_id FROM project WHERE project_number = 'P-1001'").ToString()
        b.Get("Cal/CalendarDetailView.aspx?Page=Calendar")
        b.Get("Cal/EventDetails.aspx?Page=Calendar")
        ' The same project id fills both project lists, and chkOutlook=on is the Outlook tick this
        ' test is about.
        b.Post("Cal/EventDetails.aspx?Page=Calendar", "__EVENTTARGET=lnkSave", "txtEventID=Roof inspection", "DDProjectID=" & project, "ddProjectName=" & project,
               "DDType=00000003-0000-0000-0000-000000000000", "txtDate=04/02/2030", "txtStartTime=09:00 AM", "txtEndTime=10:00 AM", "txtHrs=1", "chkOutlook=on")
        Dim id = CInt(_f.Scalar("SELECT event_id FROM event WHERE name = 'Roof inspection'"))
        ' Reads the flag only for this event and the admin's row; the test compares it with True
        ' and False, so the column comes back as a Boolean.
        Dim marked = Function() _f.Scalar("SELECT flag_for_search FROM user_sync_event WHERE event_id = @p0 AND user_id = @p1", id, _f.AdminID)
        Assert.Equal(True, marked())
        ' Unticked on the edit path, then ticked again: 0, then 1 (not 255).
        b.Get("Cal/EventDetails.aspx?Page=Calendar&pEventID=" & id)
        ' The page is loaded with pEventID first, and then the form goes back to the edit path
        ' with the box empty, which means it is unticked.
        b.Submit("Cal/EventDetails.aspx?Page=Calendar&pEventID=" & id, "__EVENTTARGET=lnkSave", "chkOutlook=")
        Assert.Equal(False, marked())
        b.Submit("Cal/EventDetails.aspx?Page=Calendar&pEventID=" & id, "__EVENTTARGET=lnkSave", "chkOutlook=on")
        ' Counting rows where the flag is 1 checks that ticking again stores exactly 1, not some
        ' other value that also counts as true.
        Assert.Equal(1, CInt(_f.Scalar("SELECT COUNT(*) FROM user_sync_event WHERE event_id = @p0 AND flag_for_search = 1", id)))
    End Sub
End Class
