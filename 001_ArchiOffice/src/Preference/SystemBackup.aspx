<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.SystemBackup" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>SystemBackup</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script><style>.hide { display: none; }</style></head>
<body>
<form id="form1" runat="server">
  <div id="divMessage"></div>
  <asp:ScriptManager ID="ScriptManagerStartup" runat="server" />
  <asp:Panel ID="pnlTB" runat="server" />
  <asp:ImageButton ID="cmdSave" runat="server" AlternateText="cmdSave" />
  <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
  <asp:Panel ID="Panel1" runat="server" />
  <asp:Label ID="Label1" runat="server" />
  <asp:Button ID="btnStart" runat="server" Text="btnStart" />
  <asp:CheckBox ID="chkBackupActive" runat="server" />
  <asp:Label ID="Label2" runat="server" />
  <asp:TextBox ID="txtServerOS" runat="server" />
  <asp:Label ID="Label3" runat="server" />
  <asp:TextBox ID="txtBackupPath" runat="server" />
  <asp:Label ID="Label4" runat="server" />
  <asp:ImageButton ID="imgBackupPath" runat="server" AlternateText="imgBackupPath" />
  <asp:Label ID="Label5" runat="server" />
  <asp:Panel ID="Panel2" runat="server" />
  <asp:RadioButton ID="optDaily" runat="server" GroupName="BackupType" AutoPostBack="true" />
  <asp:RadioButton ID="optHourly" runat="server" GroupName="BackupType" AutoPostBack="true" />
  <asp:Panel ID="pnlDaily" runat="server">
    <asp:Label ID="Label6" runat="server" />
    <asp:DropDownList ID="ddBackupHour" runat="server" />
  </asp:Panel>
  <asp:Panel ID="pnlHourly" runat="server">
    <asp:Label ID="Label7" runat="server" />
    <asp:Label ID="Label9" runat="server" />
    <asp:DropDownList ID="ddFrequency" runat="server" />
    <asp:Label ID="Label10" runat="server" />
    <asp:Label ID="Label11" runat="server" />
    <asp:Panel ID="pnlDays" runat="server">
      <asp:CheckBox ID="chkMonday" runat="server" />
      <asp:CheckBox ID="chkTuesday" runat="server" />
      <asp:CheckBox ID="chkWednesday" runat="server" />
      <asp:CheckBox ID="chkThursday" runat="server" />
      <asp:CheckBox ID="chkFriday" runat="server" />
      <asp:CheckBox ID="chkSaturday" runat="server" />
      <asp:CheckBox ID="chkSunday" runat="server" />
    </asp:Panel>
    <asp:Panel ID="Panel4" runat="server">
      <asp:DropDownList ID="ddBetweenA" runat="server" />
      <asp:DropDownList ID="ddBetweenB" runat="server" />
      <asp:Label ID="Label8" runat="server" />
    </asp:Panel>
  </asp:Panel>
  <asp:Label ID="Label12" runat="server" />
</form>
</body>
</html>
