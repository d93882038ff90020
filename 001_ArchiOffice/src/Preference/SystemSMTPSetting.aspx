<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.SystemSMTPSetting" %>
<!DOCTYPE html>
<html>
<head runat="server" id="Head1"><title>SystemSMTPSetting</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script><style>.hide { display: none; }</style></head>
<body>
<form id="form1" runat="server">
  <div id="divMessage"></div>
  <asp:ScriptManager ID="ScriptManagerStartup" runat="server" />
  <asp:Panel ID="pnlTB" runat="server" />
  <asp:Label ID="l1" runat="server" />
  <asp:Panel ID="pnlMain" runat="server" />
  <asp:Label ID="Label47" runat="server" />
  <asp:Label ID="lblOutgoingserver" runat="server" />
  <asp:TextBox ID="txtOutGoingMailServer" runat="server" />
  <asp:CheckBox ID="chkUseSMTPServerAuth" runat="server" />
  <asp:Label ID="Label50" runat="server" />
  <asp:TextBox ID="txtOutGoingEmailAdd" runat="server" />
  <asp:Label ID="Label54" runat="server" />
  <asp:TextBox ID="txtUserName" runat="server" />
  <asp:Label ID="Label55" runat="server" />
  <asp:TextBox ID="txtUserPassword" runat="server" />
  <asp:CheckBox ID="chkUseSSL" runat="server" />
  <asp:Label ID="Label78" runat="server" />
  <div id="divUserInfo" runat="server"></div>
  <asp:Label ID="lblUserName" runat="server" />
  <asp:TextBox ID="txtYourName" runat="server" />
  <asp:Label ID="lblEmlFrom" runat="server" />
  <asp:TextBox ID="txtEmlFrom" runat="server" />
  <asp:Label ID="lblMailCC" runat="server" />
  <asp:TextBox ID="txtMailCC" runat="server" />
  <asp:Label ID="lblMailBCC" runat="server" />
  <asp:TextBox ID="txtMailBCC" runat="server" />
  <asp:Label ID="Label83" runat="server" />
  <div id="divLoginIfo" runat="server"></div>
  <asp:Label ID="Label48" runat="server" />
  <asp:TextBox ID="txtLoginID" runat="server" />
  <asp:Label ID="Label49" runat="server" />
  <asp:TextBox ID="txtPassword" runat="server" />
  <asp:Label ID="Label61" runat="server" />
  <asp:ImageButton ID="cmdTestSMTP" runat="server" AlternateText="cmdTestSMTP" />
  <asp:Label ID="Label51" runat="server" />
  <div id="divOtherSettings" runat="server"></div>
  <asp:Label ID="Label53" runat="server" />
  <asp:DropDownList ID="ddDeliveryMethod" runat="server" />
  <asp:Label ID="Label57" runat="server" />
  <asp:TextBox ID="txtDirName" runat="server" />
  <asp:Label ID="Label56" runat="server" />
  <asp:TextBox ID="txtPortNo" runat="server" />
  <asp:Label ID="Label52" runat="server" />
  <asp:DropDownList ID="ddAuthenticate" runat="server" />
  <div id="divSettingTest" runat="server"></div>
  <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
  <asp:HiddenField ID="hdnAOMode" runat="server" />
  <asp:HiddenField ID="hdnIsSavedSetting" runat="server" />
  <asp:HiddenField ID="hdnBufferState" runat="server" />
</form>
</body>
</html>
