<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.RFPDefaults" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>RFPDefaults</title>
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
  <asp:TextBox ID="txtRFPNumber" runat="server" />
  <asp:ImageButton ID="btnRFPNum" runat="server" AlternateText="btnRFPNum" />
  <asp:Label ID="Label14" runat="server" />
  <asp:CheckBox ID="chkUseContactsAddress" runat="server" />
  <asp:HiddenField ID="hdnBufferState" runat="server" />
</form>
</body>
</html>
