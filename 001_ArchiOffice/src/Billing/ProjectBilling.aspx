<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.ProjectBilling" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>ProjectBilling</title><style>.hide { display: none; }</style></head>
<body>
<form id="form1" runat="server">
  <asp:HiddenField ID="hdnbillingtab" runat="server" />
  <asp:HiddenField ID="hdnGeneralQV" runat="server" />
  <iframe id="frmSummary" src="ProjectSummary.aspx"></iframe>
  <iframe id="frmInvoices" src="ProjectInvoices.aspx"></iframe>
  <iframe id="frmTransactions" src="ProjectTransaction.aspx"></iframe>
  <iframe id="frmOptions" src="ProjectOptions.aspx"></iframe>
  <iframe id="frmInvoiceSetting" src="ProjectBillingInvoicesetting.aspx"></iframe>
  <iframe id="frmInvoiceOptions" src="OptionsFrm.aspx"></iframe>
  <a href="projectinvoicesList.aspx" target="_blank">Invoice list</a>
  <a href="dlgInvoiceTax.aspx" target="_blank">Invoice tax</a>
</form>
</body>
</html>
