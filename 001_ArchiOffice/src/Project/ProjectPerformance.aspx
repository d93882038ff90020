<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.ProjectPerformance" %>
<%@ Register TagPrefix="ao" Namespace="ArchiOffice" Assembly="ArchiOffice" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>ProjectPerformance</title></head>
<body>
<form id="form1" runat="server">
  <asp:ScriptManager ID="ScriptManager1" runat="server" />
  <asp:Panel ID="pnlQuickview" runat="server" />
  <asp:Label ID="lblProjNo" runat="server" />
  <asp:TextBox ID="txtProjNo" runat="server" />
  <asp:Label ID="lblProjName" runat="server" />
  <asp:TextBox ID="txtProjName" runat="server" />
  <asp:LinkButton ID="lnkBillingClient" runat="server" Text="lnkBillingClient" />
  <asp:TextBox ID="txtBillingClient" runat="server" />
  <asp:Label ID="lblTotalCostToDate" runat="server" />
  <asp:TextBox ID="txtTotalCostToDate" runat="server" />
  <asp:Label ID="lblNetBillPlusMarkup" runat="server" />
  <asp:TextBox ID="txtNetBillPlusMarkup" runat="server" />
  <asp:Label ID="viewType" runat="server" />
  <asp:RadioButton ID="radioAccured" runat="server" GroupName="perf" AutoPostBack="true" Checked="true" Text="Accured" />
  <asp:RadioButton ID="radioCash" runat="server" GroupName="perf" AutoPostBack="true" Text="Cash" />
  <asp:Label ID="lblTotalAccuredProfit" runat="server" />
  <asp:TextBox ID="txtTotalAccuredProfit" runat="server" />
  <asp:Label ID="lblProfitability" runat="server" />
  <asp:TextBox ID="txtProfitability" runat="server" />
  <asp:Button ID="btnRefresh" runat="server" Text="btnRefresh" />
  <asp:GridView ID="gridBasicServices" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundField DataField="phase_name" HeaderText="Phase" />
      <asp:BoundField DataField="BudgetedHours" HeaderText="Budgeted" />
      <asp:BoundField DataField="TotalHours" HeaderText="Hours" />
      <asp:BoundField DataField="clc_qv_cost" HeaderText="Cost" />
      <asp:BoundField DataField="clc_qv_billed" HeaderText="Billed" />
          <asp:TemplateField><ItemTemplate><asp:GridView ID="gridBasicServices1" runat="server" AutoGenerateColumns="false" ShowHeader="false" OnRowDataBound="gridBasicServicesN_RowBound"><Columns><asp:BoundField DataField="phase_name" HeaderText="Phase" /><asp:BoundField DataField="BudgetedHours" HeaderText="Budgeted" /><asp:BoundField DataField="TotalHours" HeaderText="Hours" /><asp:BoundField DataField="clc_qv_cost" HeaderText="Cost" /><asp:BoundField DataField="clc_qv_billed" HeaderText="Billed" /><asp:TemplateField><ItemTemplate><asp:GridView ID="gridBasicServices2" runat="server" AutoGenerateColumns="false" ShowHeader="false" OnRowDataBound="gridBasicServicesN_RowBound"><Columns><asp:BoundField DataField="phase_name" HeaderText="Phase" /><asp:BoundField DataField="BudgetedHours" HeaderText="Budgeted" /><asp:BoundField DataField="TotalHours" HeaderText="Hours" /><asp:BoundField DataField="clc_qv_cost" HeaderText="Cost" /><asp:BoundField DataField="clc_qv_billed" HeaderText="Billed" /><asp:TemplateField><ItemTemplate><asp:GridView ID="gridBasicServices3" runat="server" AutoGenerateColumns="false" ShowHeader="false"><Columns><asp:BoundField DataField="phase_name" HeaderText="Phase" /><asp:BoundField DataField="BudgetedHours" HeaderText="Budgeted" /><asp:BoundField DataField="TotalHours" HeaderText="Hours" /><asp:BoundField DataField="clc_qv_cost" HeaderText="Cost" /><asp:BoundField DataField="clc_qv_billed" HeaderText="Billed" /></Columns></asp:GridView></ItemTemplate></asp:TemplateField></Columns></asp:GridView></ItemTemplate></asp:TemplateField></Columns></asp:GridView></ItemTemplate></asp:TemplateField>
    </Columns>
  </asp:GridView>
  <asp:GridView ID="gridAdditionalServices" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundField DataField="Job_Code" HeaderText="Job code" />
      <asp:BoundField DataField="BudgetedHours" HeaderText="Budgeted" />
      <asp:BoundField DataField="TotalHours" HeaderText="Hours" />
      <asp:BoundField DataField="clc_qv_cost" HeaderText="Cost" />
      <asp:BoundField DataField="clc_qv_billed" HeaderText="Billed" />
          <asp:TemplateField><ItemTemplate><asp:GridView ID="gridAdditionalServices1" runat="server" AutoGenerateColumns="false" ShowHeader="false" OnRowDataBound="gridAddlServicesN_RowBound"><Columns><asp:BoundField DataField="Job_Code" HeaderText="Job code" /><asp:BoundField DataField="BudgetedHours" HeaderText="Budgeted" /><asp:BoundField DataField="TotalHours" HeaderText="Hours" /><asp:BoundField DataField="clc_qv_cost" HeaderText="Cost" /><asp:BoundField DataField="clc_qv_billed" HeaderText="Billed" /><asp:TemplateField><ItemTemplate><asp:GridView ID="gridAdditionalServices2" runat="server" AutoGenerateColumns="false" ShowHeader="false" OnRowDataBound="gridAddlServicesN_RowBound"><Columns><asp:BoundField DataField="Job_Code" HeaderText="Job code" /><asp:BoundField DataField="BudgetedHours" HeaderText="Budgeted" /><asp:BoundField DataField="TotalHours" HeaderText="Hours" /><asp:BoundField DataField="clc_qv_cost" HeaderText="Cost" /><asp:BoundField DataField="clc_qv_billed" HeaderText="Billed" /><asp:TemplateField><ItemTemplate><asp:GridView ID="gridAdditionalServices3" runat="server" AutoGenerateColumns="false" ShowHeader="false"><Columns><asp:BoundField DataField="Job_Code" HeaderText="Job code" /><asp:BoundField DataField="BudgetedHours" HeaderText="Budgeted" /><asp:BoundField DataField="TotalHours" HeaderText="Hours" /><asp:BoundField DataField="clc_qv_cost" HeaderText="Cost" /><asp:BoundField DataField="clc_qv_billed" HeaderText="Billed" /></Columns></asp:GridView></ItemTemplate></asp:TemplateField></Columns></asp:GridView></ItemTemplate></asp:TemplateField></Columns></asp:GridView></ItemTemplate></asp:TemplateField>
    </Columns>
  </asp:GridView>
  <asp:Label ID="lblBCostToDate" runat="server" />
  <asp:Label ID="lblBBilledToDate" runat="server" />
  <asp:Label ID="lblBTotalBilled" runat="server" />
  <asp:Label ID="lblATotTotalHours" runat="server" />
  <asp:Label ID="lblATotBudHours" runat="server" />
  <asp:Label ID="lblATotOverBudHours" runat="server" />
  <asp:HiddenField ID="hdnAOMode" runat="server" />
</form>
</body>
</html>
