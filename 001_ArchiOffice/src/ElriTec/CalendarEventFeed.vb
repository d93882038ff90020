Imports ArchiOffice
Imports System.Globalization
Imports System.Web.Script.Serialization

Namespace Global.ElriTec
    ''' <summary>
    ''' The events the Calendar view shows for its date range (?start=yyyy-MM-dd&amp;end=yyyy-MM-dd), read
    ''' through EventDAO.getEvents and answered as JSON, with start and end in the form the Calendar
    ''' page methods parse back ("dd-MM-yyyy hh:mm:ss tt"). The ids go to Session("idList"): the
    ''' events UpdateEvent, UpdateEventTime and deleteEvent may change are those the view was given.
    ''' </summary>
    Public Class CalendarEventFeed
        Implements IHttpHandler, IRequiresSessionState

        Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
            If context.Session("ID") <> context.Session.SessionID Then Return
            Dim lStart As Date = Date.ParseExact(context.Request.QueryString("start"), "yyyy-MM-dd", CultureInfo.InvariantCulture)
            Dim lEnd As Date = Date.ParseExact(context.Request.QueryString("end"), "yyyy-MM-dd", CultureInfo.InvariantCulture)
            Dim lIdList As New List(Of Integer)
            Dim lEvents As New List(Of ImproperCalendarEvent)
            For Each cevent As CalendarEvent In New EventDAO().getEvents(lStart, lEnd)
                lEvents.Add(New ImproperCalendarEvent With {
                    .id = cevent.id, .title = cevent.title, .description = cevent.description,
                    .start = cevent.start.ToString("dd-MM-yyyy hh:mm:ss tt", CultureInfo.InvariantCulture),
                    .end = cevent.end.ToString("dd-MM-yyyy hh:mm:ss tt", CultureInfo.InvariantCulture),
                    .project_id = cevent.project_id, .project_No = cevent.project_No, .project_Name = cevent.project_Name,
                    .event_type = cevent.event_type, .event_type_id = cevent.event_type_id,
                    .alldayflag_chktype = cevent.alldayflag_chktype, .Duration = cevent.Duration, .user_id = cevent.user_id})
                lIdList.Add(cevent.id)
            Next
            context.Session("idList") = lIdList
            context.Response.ContentType = "application/json"
            context.Response.Write(New JavaScriptSerializer().Serialize(lEvents))
        End Sub

        Public ReadOnly Property IsReusable() As Boolean Implements IHttpHandler.IsReusable
            Get
                Return False
            End Get
        End Property
    End Class
End Namespace
