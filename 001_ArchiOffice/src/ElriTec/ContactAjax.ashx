<%@ WebHandler Language="C#" Class="ElriTec.ContactAjax" %>
