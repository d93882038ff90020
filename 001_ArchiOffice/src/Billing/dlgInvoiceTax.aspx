<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.dlgInvoiceTax" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>dlgInvoiceTax</title><style>.hide { display: none; }</style></head>
<body>
<form id="form1" runat="server">
  <asp:Panel ID="pnlsliptax" runat="server" />
  <asp:DropDownList ID="ddlTaxType" runat="server"><asp:ListItem Value="no_tax">No Tax</asp:ListItem><asp:ListItem Value="flat_rate">Flat Rate</asp:ListItem><asp:ListItem Value="two_rates">Two Rates</asp:ListItem><asp:ListItem Value="slip_specific">Slip Specific</asp:ListItem></asp:DropDownList>
  <asp:Label ID="Label30" runat="server" />
  <asp:Label ID="lblCstmTaxPST" runat="server" />
  <asp:CheckBox ID="chkapplyPST" runat="server" />
  <asp:Label ID="Label32" runat="server" />
  <asp:TextBox ID="txtapplyPST" runat="server" />
  <asp:Label ID="Label2" runat="server" />
  <asp:Label ID="lblCstmTaxGST" runat="server" />
  <asp:CheckBox ID="chkapplyGST" runat="server" />
  <asp:Label ID="Label33" runat="server" />
  <asp:TextBox ID="txtapplyGST" runat="server" />
  <div id="div_TEGrid" runat="server"></div>
  <asp:GridView ID="gridDetails" runat="server" AutoGenerateColumns="true" />
</form>
</body>
</html>
