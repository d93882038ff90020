<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.Finddocuments" %>
<%@ Register TagPrefix="ao" Namespace="ArchiOffice" Assembly="ArchiOffice" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Finddocuments</title></head>
<body>
<form id="form1" runat="server">
  <asp:HiddenField ID="currentDateString" runat="server" />
  <asp:Label ID="lblprjno" runat="server" />
  <asp:Label ID="lblprjname" runat="server" />
  <asp:TextBox ID="txt_to" runat="server" />
  <asp:TextBox ID="txt_calsent" runat="server" />
  <asp:TextBox ID="txt_prjno" runat="server" />
  <asp:TextBox ID="txt_contactname" runat="server" />
  <asp:TextBox ID="txt_lvby" runat="server" />
  <asp:Label ID="lbl_lstvby" runat="server" />
  <asp:Label ID="lblprjno0" runat="server" />
  <asp:Label ID="lbl_senton0" runat="server" />
  <asp:Label ID="lblcontact" runat="server" />
  <asp:TextBox ID="txt_prjname" runat="server" />
  <asp:Label ID="lbl_to" runat="server" />
  <asp:Button ID="btnFind" runat="server" Text="Find" />
</form>
</body>
</html>
