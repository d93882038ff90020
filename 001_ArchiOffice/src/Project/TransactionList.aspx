<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.TransactionList" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>TransactionList</title><style>.hide { display: none; }</style></head>
<body>
<form id="form1" runat="server">
  <asp:GridView ID="projecttransactionGrd" runat="server" AutoGenerateColumns="true" />
</form>
</body>
</html>
