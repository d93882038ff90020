<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.Payments" %>
<%@ Register Assembly="System.Web.DataVisualization" Namespace="System.Web.UI.DataVisualization.Charting" TagPrefix="asp" %>
<!DOCTYPE html>
<html>
<head id="Head" runat="server"><title>Payments</title><style>.hide { display: none; }</style></head>
<body>
<form id="form1" runat="server">
  <asp:Chart ID="payments_Chart" runat="server"><ChartAreas><asp:ChartArea Name="chartArea" /></ChartAreas></asp:Chart>
</form>
</body>
</html>
