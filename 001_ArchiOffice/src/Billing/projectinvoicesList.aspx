<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.projectInvoicesList" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>projectInvoicesList</title><style>.hide { display: none; }</style></head>
<body>
<form id="form1" runat="server">
  <asp:GridView ID="projectinvoicesGrd" runat="server" AutoGenerateColumns="true">
    <Columns>
      <asp:TemplateField><ItemTemplate><asp:ImageButton ID="selectinvoice" runat="server" /><asp:Label ID="invoicemethod" runat="server" /><asp:Label ID="islock" runat="server" /></ItemTemplate></asp:TemplateField>
    </Columns>
  </asp:GridView>
</form>
</body>
</html>
