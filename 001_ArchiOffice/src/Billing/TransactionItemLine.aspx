<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.TransactionItemLine" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>TransactionItemLine</title><style>.hide { display: none; }</style></head>
<body>
<form id="TransactionDetailFrm" runat="server">
  <asp:GridView ID="transItemDetailGrd" runat="server" AutoGenerateColumns="true">
    <Columns>
      <asp:TemplateField><ItemTemplate><asp:Label ID="notesLbl" runat="server" /><asp:Label ID="projectnameLbl" runat="server" /><asp:Label ID="transtypeLbl" runat="server" /></ItemTemplate></asp:TemplateField>
    </Columns>
  </asp:GridView>
  <asp:TextBox ID="amountappliedTxt" runat="server" />
</form>
</body>
</html>
