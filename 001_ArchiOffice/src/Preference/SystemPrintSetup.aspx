<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.SystemPrintSetUp" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>SystemPrintSetup</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script><style>.hide { display: none; }</style></head>
<body>
<form id="form1" runat="server">
  <div id="divMessage"></div>
  <asp:ScriptManager ID="ScriptManagerStartup" runat="server" />
  <asp:Panel ID="pnlTB" runat="server" />
  <asp:ImageButton ID="cmdSave" runat="server" AlternateText="cmdSave" />
  <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
  <asp:Panel ID="Panel5" runat="server" />
  <asp:Panel ID="Panel1" runat="server" />
  <asp:Label ID="Label1" runat="server" />
  <asp:DropDownList ID="ddStandardPaper" runat="server"><asp:ListItem>Letter</asp:ListItem><asp:ListItem>Legal</asp:ListItem><asp:ListItem>A4</asp:ListItem></asp:DropDownList>
  <asp:Panel ID="Panel2" runat="server" />
  <asp:Label ID="Label2" runat="server" />
  <asp:DropDownList ID="ddStandardLabel" runat="server" />
  <asp:Panel ID="Panel3" runat="server" />
  <asp:Label ID="Label3" runat="server" />
  <asp:DropDownList ID="ddStandardEnvelope" runat="server" />
  <asp:CheckBox ID="chkReportPrint" runat="server" />
  <asp:Label ID="Label12" runat="server" />
  <asp:HiddenField ID="hdnBufferState" runat="server" />
  <asp:HiddenField ID="hdnAOMode" runat="server" />
</form>
</body>
</html>
