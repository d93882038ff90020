<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.InvoiceList" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>InvoiceList</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script><style>.hide { display: none; }</style>
<script type="text/javascript">
  // An invoice deleted in its window leaves the list (InvDel: the list is shown again without that invoice).
  function gf_ReloadMe(invoiceId) {
    document.getElementById('hdnInvId').value = invoiceId;
    __doPostBack('grdInvoices', 'InvDel');
  }
</script></head>
<body>
<form id="form1" runat="server">
  <%-- The code registers scripts through ScriptManager, which under Mono needs one on the page. --%>
  <asp:ScriptManager ID="ScriptManagerStartup" runat="server" />
  <asp:TextBox ID="txtFind" runat="server" />
  <asp:ImageButton ID="cmdFind" runat="server" AlternateText="cmdFind" />
  <asp:LinkButton ID="lnkPrint" runat="server" Text="lnkPrint" />
  <asp:LinkButton ID="lnk_return" runat="server" Text="lnk_return" />
  <asp:LinkButton ID="lnkfind" runat="server" Text="lnkfind" />
  <asp:LinkButton ID="lnkrefind" runat="server" Text="lnkrefind" />
  <asp:LinkButton ID="lnkFindAll" runat="server" Text="lnkFindAll" />
  <asp:LinkButton ID="lnkPrintInvoicelist" runat="server" Text="lnkPrintInvoicelist" />
  <asp:GridView ID="grdInvoices" runat="server" AutoGenerateColumns="true">
    <Columns>
      <asp:TemplateField><ItemTemplate><asp:HiddenField ID="invoiceid" runat="server" Value='<%# Eval("invoice_id") %>' /><asp:HiddenField ID="hdnuserid" runat="server" Value='<%# Eval("created_by_id") %>' /><asp:ImageButton ID="cmd_copyitem" runat="server" /><asp:HiddenField ID="hdnDraft" runat="server" Value='<%# Convert.ToInt32(Eval("flag_draft")) %>' /></ItemTemplate></asp:TemplateField>
    </Columns>
  </asp:GridView>
  <asp:Label ID="lblInvoiceTot" runat="server" />
  <asp:TextBox ID="txtSumTotalInvoice" runat="server" />
  <asp:HiddenField ID="hdnInvId" runat="server" />
</form>
</body>
</html>
