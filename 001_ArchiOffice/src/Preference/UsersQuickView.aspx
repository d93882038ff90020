<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.UsersQuickView" %>
<%@ Register TagPrefix="ao" Namespace="ArchiOffice" Assembly="ArchiOffice" %>
<%@ Register TagPrefix="uc" TagName="DateTimeRangeSelector" Src="~/DateTimeRangeSelector.ascx" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>UsersQuickView</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script><style>.hide { display: none; }</style></head>
<body>
<form id="form1" runat="server">
  <div id="divMessage"></div>
  <asp:ScriptManager ID="ScriptManagerStartup" runat="server" />
  <asp:Panel ID="pnlTB" runat="server" />
  <asp:ImageButton ID="cmdSave" runat="server" AlternateText="cmdSave" />
  <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
  <asp:Label ID="lblTitle" runat="server" />
  <asp:Panel ID="pnlMain" runat="server" />
  <asp:LinkButton ID="lnkPrint" runat="server" Text="lnkPrint" />
  <div id="divEmployeeQuickView" runat="server"></div>
  <ao:MonoDataGrid ID="gridEmployeeQuickView" runat="server" AutoGenerateColumns="false" AllowSorting="true">
    <Columns>
      <asp:BoundColumn DataField="user_id"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
      <asp:BoundColumn DataField="UserName" HeaderText="Employee" SortExpression="UserName" />
      <asp:BoundColumn DataField="CHrs" HeaderText="Chargeable" SortExpression="CHrs" />
      <asp:BoundColumn DataField="NCHrs" HeaderText="Non-chargeable" SortExpression="NCHrs" />
      <asp:BoundColumn DataField="IHrs" HeaderText="Internal" SortExpression="IHrs" />
      <asp:BoundColumn DataField="THrs" HeaderText="Total" SortExpression="THrs" />
      <asp:BoundColumn DataField="RequiredHrs" HeaderText="Required" SortExpression="RequiredHrs" />
      <asp:TemplateColumn HeaderText="Efficiency" SortExpression="Efficiency"><ItemTemplate><asp:Label ID="lblWKEfficiency" runat="server" Text='<%# string.Format("{0:0}%", Convert.ToDouble(Eval("Efficiency")) * 100) %>' /></ItemTemplate></asp:TemplateColumn>
    </Columns>
  </ao:MonoDataGrid>
  <asp:Label ID="Label2" runat="server" />
  <asp:Label ID="Label3" runat="server" />
  <asp:Label ID="Label4" runat="server" />
  <asp:TextBox ID="txtWeekEfficiency" runat="server" />
  <asp:Panel ID="pnlTextBoxes" runat="server" />
  <asp:Panel ID="UpperControls" runat="server">
    <asp:Label ID="Label5" runat="server" />
    <asp:TextBox ID="txtControlHours" runat="server" />
    <asp:Label ID="Label1" runat="server" />
    <asp:TextBox ID="txtEfficiencyThreshold" runat="server" />
  </asp:Panel>
  <asp:Label ID="lbldate" runat="server" />
  <asp:Panel ID="LowerControls" runat="server" />
  <uc:DateTimeRangeSelector ID="drsslip_date" runat="server" />
  <asp:HiddenField ID="hdnRange" runat="server" />
  <asp:HiddenField ID="hdnBufferState" runat="server" />
</form>
</body>
</html>
