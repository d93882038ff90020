<%@ WebHandler Language="C#" Class="ElriTec.CalendarEventFeed" %>
