<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.SystemFormats" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>SystemFormats</title>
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
  <asp:DropDownList ID="ddPhoneNumberFormat" runat="server" />
  <asp:Label ID="Label1" runat="server" />
  <asp:Button ID="btnUpdate" runat="server" Text="btnUpdate" />
  <asp:CheckBox ID="chkUnformatted" runat="server" />
  <asp:CheckBox ID="chkSplitExtension" runat="server" />
  <asp:Panel ID="Panel2" runat="server" />
  <asp:DropDownList ID="ddDateFormat" runat="server">
    <asp:ListItem Value="MM/DD/YYYY">MM/DD/YYYY</asp:ListItem>
    <asp:ListItem Value="DD/MM/YYYY">DD/MM/YYYY</asp:ListItem>
  </asp:DropDownList>
  <asp:Label ID="Label3" runat="server" />
  <asp:Panel ID="Panel3" runat="server" />
  <asp:DropDownList ID="ddCurrencyFormat" runat="server" />
  <asp:DropDownList ID="ddCurrencySample" runat="server" />
  <asp:Label ID="Label2" runat="server" />
  <asp:Label ID="lblSampleCurrencyFormat" runat="server" />
  <asp:Panel ID="Panel6" runat="server" />
  <asp:Label ID="Label5" runat="server" />
  <asp:Button ID="btnrestoreDefault" runat="server" Text="btnrestoreDefault" />
  <asp:Panel ID="Panel4" runat="server" />
  <asp:DropDownList ID="ddTimeFormat" runat="server">
    <asp:ListItem Value="hh:mm tt">12 hour (hh:mm AM/PM)</asp:ListItem>
    <asp:ListItem Value="HH:mm">24 hour (HH:mm)</asp:ListItem>
  </asp:DropDownList>
  <asp:Label ID="Label4" runat="server" />
  <asp:Label ID="Label12" runat="server" />
  <asp:HiddenField ID="hdnBufferState" runat="server" />
</form>
</body>
</html>
