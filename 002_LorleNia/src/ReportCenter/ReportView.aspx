<%@ Page Language="C#" AutoEventWireup="false" Inherits="LorleNia.ReportView" %>
<%@ Register Assembly="CrystalDecisions" Namespace="CrystalDecisions.Web" TagPrefix="CR" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>ReportView</title></head>
<body>
<form id="form1" runat="server">
  <asp:Label ID="lblReportIndex" runat="server" style="display:none" />
  <CR:CrystalReportViewer ID="CrystalReportViewer1" runat="server" />
</form>
</body>
</html>
