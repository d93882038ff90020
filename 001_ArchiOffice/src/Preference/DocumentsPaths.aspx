<%@ Page Language="C#" AutoEventWireup="false" Inherits="ElriTec.DocumentsPaths" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>DocumentsPaths</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script><style>.hide { display: none; }</style></head>
<body>
<form id="form1" runat="server">
  <div id="divMessage"></div>
  <asp:ScriptManager ID="ScriptManagerStartup" runat="server" />
  <asp:Panel ID="pnlTB" runat="server" />
  <asp:ImageButton ID="cmdSave" runat="server" AlternateText="cmdSave" />
  <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
  <asp:Label ID="Label12" runat="server" />
  <asp:Panel ID="Panel1" runat="server" />
  <asp:Label ID="Label13" runat="server" />
  <asp:TextBox ID="txtStoragePathMac" runat="server" />
  <asp:Label ID="Label14" runat="server" />
  <asp:TextBox ID="txtStoragePathWin" runat="server" />
  <asp:Label ID="Label15" runat="server" />
  <asp:TextBox ID="txtLinkPathMac" runat="server" />
  <asp:Label ID="Label16" runat="server" />
  <asp:TextBox ID="txtLinkPathWin" runat="server" />
  <asp:Label ID="lblLegacyInvoices" runat="server" />
  <asp:TextBox ID="txtLegacyInvoices" runat="server" />
  <asp:ImageButton ID="btnStoragePathMac" runat="server" AlternateText="btnStoragePathMac" />
  <asp:ImageButton ID="btnStoragePathWin" runat="server" AlternateText="btnStoragePathWin" />
  <asp:ImageButton ID="btnLinkPathMac" runat="server" AlternateText="btnLinkPathMac" />
  <asp:ImageButton ID="btnLinkPathWin" runat="server" AlternateText="btnLinkPathWin" />
  <asp:ImageButton ID="btnLinkLegacyInvoices" runat="server" AlternateText="btnLinkLegacyInvoices" />
</form>
</body>
</html>
