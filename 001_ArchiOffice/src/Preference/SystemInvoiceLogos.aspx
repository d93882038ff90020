<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.SystemInvoiceLogos" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>SystemInvoiceLogos</title><style>.hide { display: none; }</style>
<script type="text/javascript">
  // The upload panel for the invoice's header or footer logo (field: the column cmdAddLogo fills).
  function lf_showAddLogo(field) {
    document.getElementById('HiddenHeaderOrFooter').value = field;
    document.getElementById('pnlAddLogo').className = '';
    return false;
  }
</script></head>
<body>
<form id="form1" runat="server">
  <asp:ScriptManager ID="ScriptManagerStartup" runat="server" />
  <asp:Panel ID="Panel1" runat="server" />
  <asp:Panel ID="Panel2" runat="server" />
  <asp:Label ID="Label13" runat="server" />
  <asp:Panel ID="Panel4" runat="server" />
  <asp:Image ID="imgInvoiceHeader" runat="server" />
  <asp:ImageButton ID="btnAddInvoiceHeader" runat="server" AlternateText="btnAddInvoiceHeader" OnClientClick="return lf_showAddLogo('invoice_header');" />
  <asp:ImageButton ID="btnRemoveInvoiceHeader" runat="server" AlternateText="btnRemoveInvoiceHeader" />
  <asp:Panel ID="Panel3" runat="server" />
  <asp:Label ID="Label1" runat="server" />
  <asp:Panel ID="Panel5" runat="server" />
  <asp:Image ID="imgInvoiceFooter" runat="server" />
  <asp:ImageButton ID="btnAddInvoiceFooter" runat="server" AlternateText="btnAddInvoiceFooter" OnClientClick="return lf_showAddLogo('invoice_footer');" />
  <asp:ImageButton ID="btnRemoveInvoiceFooter" runat="server" AlternateText="btnRemoveInvoiceFooter" />
  <asp:Label ID="Label12" runat="server" />
  <asp:Panel ID="pnlAddLogo" runat="server" CssClass="hide">
    <asp:Label ID="Label7" runat="server" />
    <asp:Button ID="cmdCancel" runat="server" Text="cmdCancel" OnClientClick="document.getElementById('pnlAddLogo').className = 'hide'; return false;" />
    <asp:Button ID="cmdAddLogo" runat="server" Text="cmdAddLogo" />
    <input type="file" id="myFile" runat="server" />
  </asp:Panel>
  <asp:HiddenField ID="HiddenHeaderOrFooter" runat="server" />
</form>
</body>
</html>
