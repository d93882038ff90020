<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.ReportCenter" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Report Center</title></head>
<body style="margin:0">
<form id="form1" runat="server">
  <iframe id="fmReports" runat="server" style="border:0;width:100%;height:100vh"></iframe>
</form>
</body>
</html>
