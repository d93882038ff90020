<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.ProjectPhotoDetailView" %>
<%@ Register TagPrefix="ao" Namespace="ArchiOffice" Assembly="ArchiOffice" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>ProjectPhotoDetailView</title></head>
<body>
<form id="ProjectTeam" runat="server">
  <asp:ScriptManager ID="ScriptManager1" runat="server" />
  <ao:MonoDataGrid ID="gridTeam" runat="server" AutoGenerateColumns="true" />
  <asp:Label ID="Label5" runat="server" />
  <asp:CheckBox ID="chkUse" runat="server" />
  <asp:TextBox ID="txttitle" runat="server" />
  <asp:Label ID="Label1" runat="server" />
  <asp:Label ID="Label20" runat="server" />
  <asp:TextBox ID="txtBio" runat="server" />
  <asp:Button ID="donBtn" runat="server" Text="donBtn" />
  <asp:Label ID="Label21" runat="server" />
  <asp:TextBox ID="txtBio0" runat="server" />
  <asp:HiddenField ID="hdn_contact" runat="server" />
</form>
</body>
</html>
