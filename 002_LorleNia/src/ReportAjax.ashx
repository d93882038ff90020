<%@ WebHandler Language="C#" Class="LorleNia.ReportAjax" %>
