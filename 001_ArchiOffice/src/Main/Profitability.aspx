<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.Profitability" %>
<%@ Register Assembly="System.Web.DataVisualization" Namespace="System.Web.UI.DataVisualization.Charting" TagPrefix="asp" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Profitability</title><style>.hide { display: none; }</style></head>
<body>
<form id="form1" runat="server">
  <asp:Chart ID="Profitability_Chart" runat="server"><ChartAreas><asp:ChartArea Name="chartArea" /></ChartAreas></asp:Chart>
</form>
</body>
</html>
