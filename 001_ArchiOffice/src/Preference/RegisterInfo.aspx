<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.RegisterInfo" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>RegisterInfo</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script><style>.hide { display: none; }</style></head>
<body>
<form id="form1" runat="server">
  <div id="divMessage"></div>
  <asp:ScriptManager ID="ScriptManagerStartup" runat="server" />
  <asp:Panel ID="pnlTB" runat="server" />
  <asp:ImageButton ID="cmdSave" runat="server" AlternateText="cmdSave" />
  <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
  <asp:Panel ID="Panel1" runat="server" />
  <asp:Label ID="Label2" runat="server" />
  <asp:TextBox ID="txtCompanyName" runat="server" />
  <asp:Label ID="Label3" runat="server" />
  <asp:TextBox ID="txtClientLicenseCode" runat="server" />
  <asp:Label ID="Label4" runat="server" />
  <asp:TextBox ID="txtLicenseCount" runat="server" />
  <asp:Button ID="btnValidateLicense" runat="server" Text="btnValidateLicense" />
  <asp:Label ID="Label1" runat="server" />
</form>
</body>
</html>
