<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.UsersFormats" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>UsersFormats</title>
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
  <asp:TextBox ID="txtUserNameFormat" runat="server" />
  <asp:ImageButton ID="btnDeleteUSerFormat" runat="server" AlternateText="btnDeleteUSerFormat" />
  <asp:Label ID="Label14" runat="server" />
  <asp:TextBox ID="txtSample" runat="server" />
  <asp:Button ID="btnUpdate" runat="server" Text="btnUpdate" />
  <asp:Label ID="Label15" runat="server" />
  <asp:Button ID="btnFirstInitial" runat="server" Text="btnFirstInitial" />
  <asp:Button ID="btnFirstName" runat="server" Text="btnFirstName" />
  <asp:Button ID="btnMiddleInitial" runat="server" Text="btnMiddleInitial" />
  <asp:Button ID="btnLastInitial" runat="server" Text="btnLastInitial" />
  <asp:Button ID="btnLastName" runat="server" Text="btnLastName" />
  <asp:Label ID="Label1" runat="server" />
  <asp:Label ID="Label2" runat="server" />
  <asp:Label ID="Label3" runat="server" />
  <asp:Label ID="Label4" runat="server" />
  <asp:Label ID="Label5" runat="server" />
  <asp:HiddenField ID="hdnBufferState" runat="server" />
</form>
</body>
</html>
