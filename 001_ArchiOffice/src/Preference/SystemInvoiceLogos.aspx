<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.SystemInvoiceLogos" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>SystemInvoiceLogos</title><style>.hide { display: none; }</style></head>
<body>
<form id="form1" runat="server">
  <asp:ScriptManager ID="ScriptManagerStartup" runat="server" />
  <asp:Panel ID="Panel1" runat="server" />
  <asp:Panel ID="Panel2" runat="server" />
  <asp:Label ID="Label13" runat="server" />
  <asp:Panel ID="Panel4" runat="server" />
  <asp:Image ID="imgInvoiceHeader" runat="server" />
  <asp:ImageButton ID="btnAddInvoiceHeader" runat="server" AlternateText="btnAddInvoiceHeader" />
  <asp:ImageButton ID="btnRemoveInvoiceHeader" runat="server" AlternateText="btnRemoveInvoiceHeader" />
  <asp:Panel ID="Panel3" runat="server" />
  <asp:Label ID="Label1" runat="server" />
  <asp:Panel ID="Panel5" runat="server" />
  <asp:Image ID="imgInvoiceFooter" runat="server" />
  <asp:ImageButton ID="btnAddInvoiceFooter" runat="server" AlternateText="btnAddInvoiceFooter" />
  <asp:ImageButton ID="btnRemoveInvoiceFooter" runat="server" AlternateText="btnRemoveInvoiceFooter" />
  <asp:Label ID="Label12" runat="server" />
  <asp:Panel ID="pnlAddLogo" runat="server" />
  <asp:Label ID="Label7" runat="server" />
  <asp:Button ID="cmdCancel" runat="server" Text="cmdCancel" />
  <asp:Button ID="cmdAddLogo" runat="server" Text="cmdAddLogo" />
  <input type="file" id="myFile" runat="server" />
  <asp:HiddenField ID="HiddenHeaderOrFooter" runat="server" />
</form>
</body>
</html>
