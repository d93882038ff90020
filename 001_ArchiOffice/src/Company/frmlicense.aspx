<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.frmLicense" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>frmLicense</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script><style>.hide { display: none; }</style></head>
<body>
<form id="form1" runat="server">
  <asp:ScriptManager ID="ScriptManagerStartup" runat="server" />
  <asp:ImageButton ID="cmdHelp" runat="server" AlternateText="cmdHelp" />
  <asp:LinkButton ID="lnkHelp" runat="server" Text="lnkHelp" />
  <asp:ImageButton ID="cmdValidate" runat="server" AlternateText="cmdValidate" OnClientClick="document.getElementById('btnValidate').click(); return false;" />
  <asp:LinkButton ID="lnkValidate" runat="server" Text="lnkValidate" OnClientClick="document.getElementById('btnValidate').click(); return false;" />
  <asp:ImageButton ID="cmdSave" runat="server" AlternateText="cmdSave" OnClientClick="document.getElementById('btnSave').click(); return false;" />
  <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" OnClientClick="document.getElementById('btnSave').click(); return false;" />
  <asp:ImageButton ID="cmdClose" runat="server" AlternateText="cmdClose" />
  <asp:LinkButton ID="lnkClose" runat="server" Text="lnkClose" />
  <asp:Panel ID="Panel1" runat="server" />
  <asp:Label ID="Label1" runat="server" />
  <asp:Label ID="lblCompName" runat="server" />
  <asp:TextBox ID="txtCompName" runat="server" />
  <asp:Label ID="lblAddress" runat="server" />
  <asp:TextBox ID="txtLicKey" runat="server" />
  <asp:Label ID="Label19" runat="server" />
  <asp:TextBox ID="txtRegKey" runat="server" />
  <asp:Label ID="lblMessage" runat="server" />
  <asp:ImageButton ID="btnSave" runat="server" AlternateText="btnSave" />
  <asp:ImageButton ID="btnValidate" runat="server" AlternateText="btnValidate" />
</form>
</body>
</html>
