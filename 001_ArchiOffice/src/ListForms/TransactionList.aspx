<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.TransactionListf" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>TransactionListf</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script><style>.hide { display: none; }</style></head>
<body>
<form id="form1" runat="server">
  <%-- The code registers scripts through ScriptManager, which under Mono needs one on the page. --%>
  <asp:ScriptManager ID="ScriptManagerStartup" runat="server" />
  <asp:TextBox ID="txtFind" runat="server" />
  <asp:ImageButton ID="cmdFind" runat="server" AlternateText="cmdFind" />
  <asp:LinkButton ID="lnkPrint" runat="server" Text="lnkPrint" />
  <asp:LinkButton ID="lnk_return" runat="server" Text="lnk_return" />
  <asp:LinkButton ID="lnkbtnFindAll" runat="server" Text="lnkbtnFindAll" />
  <asp:LinkButton ID="lnkPrintTransactionslist" runat="server" Text="lnkPrintTransactionslist" />
  <asp:GridView ID="projecttransactionGrd" runat="server" AutoGenerateColumns="true" />
  <asp:HiddenField ID="hdntransactionEdit" runat="server" />
</form>
</body>
</html>
