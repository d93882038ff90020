<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.ChartDetail" %>
<%@ Register TagPrefix="ao" Namespace="ArchiOffice" Assembly="ArchiOffice" %>
<%@ Register Assembly="System.Web.DataVisualization" Namespace="System.Web.UI.DataVisualization.Charting" TagPrefix="asp" %>
<%@ Register TagPrefix="uc" TagName="DateTimeRangeSelector" Src="~/DateTimeRangeSelector.ascx" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>ChartDetail</title>
<script type="text/javascript">
  // Save: the filter boxes as the code reads them (dates as typed, the charge and reimbursable choices, exclude this month).
  function fpSetChartFilters() {
    var picked = function (list) { var r = document.querySelector('#' + list + ' input:checked'); return r ? r.value : ''; };
    document.getElementById('hdnDateFrom').value = document.getElementById('dateRange_txtfromdate').value;
    document.getElementById('hdnDateTo').value = document.getElementById('dateRange_txttodate').value;
    document.getElementById('hdnChargeStatus').value = picked('rdlCharge');
    document.getElementById('hdnReimbStatus').value = picked('rdlReimbursable');
    document.getElementById('hdnExclude').value = document.getElementById('chkExcludeThisMonth').checked ? 'True' : 'False';
  }
</script></head>
<body>
<form id="form1" runat="server">
  <asp:ScriptManager ID="ScriptManager1" runat="server" />
  <asp:HiddenField ID="hdnDateFrom" runat="server" />
  <asp:HiddenField ID="hdnDateTo" runat="server" />
  <asp:HiddenField ID="hdnEmp" runat="server" />
  <asp:HiddenField ID="hdnChargeStatus" runat="server" />
  <asp:HiddenField ID="hdnReimbStatus" runat="server" />
  <asp:HiddenField ID="hdnExclude" runat="server" />
  <asp:HiddenField ID="hdn_selectedPrincipalCount" runat="server" Value="0" />
  <asp:Panel ID="pnlactionstrip" runat="server" />
  <asp:Label ID="lbChartType" runat="server" />
  <asp:DropDownList ID="ddCategory" runat="server" AutoPostBack="true" />
  <asp:Chart ID="preview_chart" runat="server" OnPostPaint="preview_chart_PostPaint"><ChartAreas><asp:ChartArea Name="chartArea" /></ChartAreas></asp:Chart>
  <uc:DateTimeRangeSelector ID="dateRange" runat="server" />
  <asp:TextBox ID="txtPrincipal" runat="server" />
  <asp:CheckBoxList ID="chkPrincipal" runat="server" />
  <asp:CheckBox ID="chkExcludeThisMonth" runat="server" />
  <asp:RadioButtonList ID="rdlCharge" runat="server"><asp:ListItem Value="0" Text="Charge" /><asp:ListItem Value="1" Text="No charge" /><asp:ListItem Value="2" Text="Both" /></asp:RadioButtonList>
  <asp:RadioButtonList ID="rdlReimbursable" runat="server"><asp:ListItem Value="0" Text="Reimbursable" /><asp:ListItem Value="1" Text="Not reimbursable" /><asp:ListItem Value="2" Text="Both" /></asp:RadioButtonList>
  <asp:Button ID="btnSaveFilters" runat="server" Text="btnSaveFilters" OnClientClick="fpSetChartFilters();" UseSubmitBehavior="false" />
</form>
</body>
</html>
