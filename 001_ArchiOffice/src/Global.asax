<%@ Application Language="C#" Inherits="ArchiOffice.Global_asax" %>
