<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.ProjectBillingInvoicesetting" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>ProjectBillingInvoicesetting</title><style>.hide { display: none; }</style></head>
<body>
<form id="form1" runat="server">
  <asp:Label ID="lbl" runat="server" />
  <asp:DropDownList ID="invoicesummarizebyLst" runat="server" />
  <asp:Label ID="Label1" runat="server" />
  <asp:CheckBox ID="invoicetimeslipChk" runat="server" />
  <asp:DropDownList ID="nvoicetimeslipLst" runat="server" />
  <asp:CheckBox ID="showhoursChk" runat="server" />
  <asp:CheckBox ID="showrateChk" runat="server" />
  <asp:Label ID="Label2" runat="server" />
  <asp:CheckBox ID="invoiceexpenceChk" runat="server" />
  <asp:DropDownList ID="invoiceexpenceLst" runat="server" />
  <asp:CheckBox ID="showquntyrateChk" runat="server" />
</form>
</body>
</html>
