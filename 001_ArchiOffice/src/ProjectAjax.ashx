<%@ WebHandler Language="C#" Class="ArchiOffice.ProjectAjax" %>
