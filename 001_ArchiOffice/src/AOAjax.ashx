<%@ WebHandler Language="C#" Class="ArchiOffice.AOAjax" %>
