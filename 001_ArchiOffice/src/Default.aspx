<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice._Default" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Login</title>
<script type="text/javascript" src="Scripts/aocommon.js"></script></head>
<body>
<%-- The form is not "form": under Mono that name matches Page.Form as well (case-insensitive) and fails. --%>
<form id="frmLogin" runat="server">
  <div id="info" runat="server"><asp:Label ID="lblPatchUpdateMessage" runat="server" /></div>
  <div id="divSessionExpired" runat="server" visible="false">Your login session has expired. Please log in again.</div>
  <asp:Label ID="lblCompanyName" runat="server" />
  <asp:Label ID="lblCurrentVersion" runat="server" />
  <div>
    User Name <asp:TextBox ID="txtUserName" runat="server" />
    Password <asp:TextBox ID="txtPassword" runat="server" TextMode="Password" />
    <asp:ImageButton ID="ibOk" runat="server" AlternateText="OK" />
    <asp:ImageButton ID="ibCancel" runat="server" AlternateText="Cancel" />
    <asp:HiddenField ID="HiddenUserName" runat="server" />
  </div>
  <asp:Label ID="lblStatus" runat="server" Visible="false" />
  <asp:Panel ID="pnlEvalAlert" runat="server" Visible="false">
    <asp:Label ID="lblEvalMsg" runat="server" />
    <asp:LinkButton ID="lnkReadyToBuy" runat="server" Text="Ready to buy?" />
    <asp:LinkButton ID="lnkLicense" runat="server" Text="Enter license key" />
  </asp:Panel>
  <asp:LinkButton ID="lnkStartUpOptions" runat="server" Text="Startup options" />
</form>
</body>
</html>
