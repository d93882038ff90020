<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.TimeExpense" %>
<%@ Register Assembly="System.Web.DataVisualization" Namespace="System.Web.UI.DataVisualization.Charting" TagPrefix="asp" %>
<!DOCTYPE html>
<%-- The Dashboard's time and expense chart (Enterprise): charge, no-charge, internal, reimbursable
     and non-reimbursable amounts by month. --%>
<html>
<head runat="server"><title>Time and Expense</title></head>
<body>
<form id="form1" runat="server">
  <asp:Chart ID="chart_time_expense" runat="server"><ChartAreas><asp:ChartArea Name="chartArea" /></ChartAreas></asp:Chart>
</form>
</body>
</html>
