<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.Maintenance" %>
<!DOCTYPE html>
<html>
<head runat="server" id="Head1"><title>Maintenance</title><style>.hide { display: none; }</style></head>
<body>
<form id="form1" runat="server">
  <asp:ScriptManager ID="ScriptManagerStartup" runat="server" />
  <asp:Panel ID="pnlTabBox" runat="server" />
  <asp:Label ID="lblOptimizeDB" runat="server" />
  <asp:Button ID="btnOptimize" runat="server" Text="btnOptimize" />
  <asp:CheckBox ID="chkDelDocs" runat="server" />
  <asp:Label ID="lblRecalculate" runat="server" />
  <asp:Button ID="btnRecAcct" runat="server" Text="btnRecAcct" />
  <asp:HiddenField ID="selectedtab" runat="server" />
  <asp:HiddenField ID="hdnProgress" runat="server" />
  <asp:HiddenField ID="hdnAOMode" runat="server" />
</form>
</body>
</html>
