<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.BillingIntegration" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>BillingIntegration</title>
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
  <asp:Panel ID="pnlAI" runat="server" />
  <asp:CheckBox ID="radQB" runat="server" />
  <asp:RadioButton ID="radAE" runat="server" />
  <asp:Panel ID="pnlAE" runat="server" />
  <asp:Label ID="Label14" runat="server" />
  <asp:DropDownList ID="ddExportType" runat="server" />
  <asp:Label ID="Label1" runat="server" />
  <asp:DropDownList ID="ddAccountMemoFormat" runat="server" />
  <asp:Label ID="Label2" runat="server" />
  <asp:ImageButton ID="cmdDelete" runat="server" AlternateText="cmdDelete" />
  <asp:Label ID="Label15" runat="server" />
  <asp:TextBox ID="txtSample" runat="server" />
  <asp:Button ID="btnCompanyName" runat="server" Text="btnCompanyName" />
  <asp:Button ID="btnContactName" runat="server" Text="btnContactName" />
  <asp:Button ID="btnProjectNumber" runat="server" Text="btnProjectNumber" />
  <asp:Button ID="btnProjectName" runat="server" Text="btnProjectName" />
  <asp:Label ID="Label16" runat="server" />
  <asp:Label ID="Label17" runat="server" />
  <asp:Label ID="Label3" runat="server" />
  <asp:Label ID="Label4" runat="server" />
  <asp:Label ID="Label18" runat="server" />
  <asp:TextBox ID="txtAccountNameFormat" runat="server" />
</form>
</body>
</html>
