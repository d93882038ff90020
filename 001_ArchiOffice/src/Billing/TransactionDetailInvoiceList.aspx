<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.TransactionDetailInvoiceList" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>TransactionDetailInvoiceList</title><style>.hide { display: none; }</style><script>function applyRow(grid, idx){ var p = window.parent.document, f = function (id) { return p.getElementById(id) ? p.getElementById(id).value : ''; }; document.getElementById('_transAmount').value = f('amountTxt'); document.getElementById('_transAmountApply').value = f('amounttoapplyTxt'); document.getElementById('_transDate').value = f('transDate'); document.getElementById('_transNotes').value = f('notesTxt'); document.getElementById('_transType').value = f('selectedtranstype'); document.getElementById('_paymentToRetainer').value = f('_paymentToRetainer'); document.getElementById('rowid').value = idx; document.getElementById('gridname').value = grid; document.getElementById('btnapplyamount').click(); }
  // After an Apply the window's amount remaining and amount to apply show what the transaction has left.
  window.onload = function () { var p = window.parent.document, r = document.getElementById('_transAmountRemaing').value; if (r !== '' && p.getElementById('amountremaingTxt')) { p.getElementById('amountremaingTxt').value = r; p.getElementById('amounttoapplyTxt').value = document.getElementById('_transAmountApply').value; } };</script></head>
<body>
<form id="TransactionDetailInvoiceListFrm" runat="server">
  <asp:GridView ID="projectinvoiceGrd" runat="server" AutoGenerateColumns="false" DataKeyNames="invoice_id" ShowFooter="true">
    <Columns>
      <asp:BoundField DataField="invoice_number" HeaderText="Invoice #" SortExpression="invoice_number" />
      <asp:BoundField DataField="invoice_date" HeaderText="Date" SortExpression="invoice_date" DataFormatString="{0:d}" />
      <asp:TemplateField HeaderText="Amount"><ItemTemplate><%# Eval("invoice_amount", "{0:N2}") %></ItemTemplate><FooterTemplate><asp:Label ID="lblinvoicetotal" runat="server" /></FooterTemplate></asp:TemplateField>
      <asp:TemplateField HeaderText="Paid"><ItemTemplate><%# Eval("invoice_paid", "{0:N2}") %></ItemTemplate><FooterTemplate><asp:Label ID="lblpaidtotal" runat="server" /></FooterTemplate></asp:TemplateField>
      <asp:TemplateField HeaderText="Due"><ItemTemplate><%# Eval("invoice_remaining", "{0:N2}") %><asp:HiddenField ID="hdninvoicereaming" runat="server" Value='<%# Eval("invoice_remaining") %>' /></ItemTemplate><FooterTemplate><asp:Label ID="lblduetotal" runat="server" /></FooterTemplate></asp:TemplateField>
      <asp:TemplateField HeaderText=""><ItemTemplate><a href="javascript:applyRow('projectinvoiceGrd', <%# Container.DataItemIndex %>)">Apply</a></ItemTemplate></asp:TemplateField>
    </Columns>
  </asp:GridView>
  <asp:GridView ID="projectsGrd" runat="server" AutoGenerateColumns="false" DataKeyNames="project_id" ShowFooter="true">
    <Columns>
      <asp:TemplateField HeaderText="Project #"><ItemTemplate><asp:Label ID="projectnumberlbl" runat="server" Text='<%# Eval("project_number") %>' /></ItemTemplate></asp:TemplateField>
      <asp:TemplateField HeaderText="Project Name"><ItemTemplate><asp:Label ID="projectnamelbl" runat="server" Text='<%# Eval("project_name") %>' /></ItemTemplate></asp:TemplateField>
      <asp:TemplateField HeaderText="Retainer"><ItemTemplate><%# Eval("clc_project_retainer_balance", "{0:N2}") %></ItemTemplate><FooterTemplate><asp:Label ID="lblretainerbalance" runat="server" /></FooterTemplate></asp:TemplateField>
      <asp:TemplateField HeaderText="Balance"><ItemTemplate><%# Eval("clc_t_project_balance", "{0:N2}") %></ItemTemplate><FooterTemplate><asp:Label ID="lblprojectbalance" runat="server" /></FooterTemplate></asp:TemplateField>
      <asp:TemplateField HeaderText=""><ItemTemplate><a href="javascript:applyRow('projectsGrd', <%# Container.DataItemIndex %>)">Apply</a></ItemTemplate></asp:TemplateField>
    </Columns>
  </asp:GridView>
  <asp:GridView ID="transItemDetailGrd" runat="server" AutoGenerateColumns="false" DataKeyNames="transaction_item_id" ShowFooter="true">
    <Columns>
      <asp:TemplateField HeaderText="Type"><ItemTemplate><asp:Label ID="transtypeLbl" runat="server" Text='<%# Eval("trans_type") %>' /></ItemTemplate></asp:TemplateField>
      <asp:BoundField DataField="TInvoice_Number" HeaderText="Invoice #" SortExpression="TInvoice_Number" />
      <asp:TemplateField HeaderText="Amount"><ItemTemplate><%# Eval("amount", "{0:N2}") %></ItemTemplate><FooterTemplate><asp:Label ID="lbltransactiontotal" runat="server" /></FooterTemplate></asp:TemplateField>
      <asp:ButtonField CommandName="Select" Text="Remove" />
    </Columns>
  </asp:GridView>
  <asp:Panel ID="transFieldspnl" runat="server" />
  <asp:HiddenField ID="_transAmount" runat="server" />
  <asp:HiddenField ID="_transAmountApply" runat="server" />
  <asp:HiddenField ID="_transAmountRemaing" runat="server" />
  <asp:HiddenField ID="_transNotes" runat="server" />
  <asp:HiddenField ID="_transDate" runat="server" />
  <asp:HiddenField ID="_transType" runat="server" />
  <asp:HiddenField ID="_transCreditCode" runat="server" />
  <asp:HiddenField ID="_transCreditName" runat="server" />
  <asp:HiddenField ID="_paymentToRetainer" runat="server" />
  <asp:HiddenField ID="_transAppliedAmount" runat="server" />
  <asp:HiddenField ID="_hiddenprojectbalance" runat="server" />
  <asp:HiddenField ID="_hiddenretainerbalance" runat="server" />
  <asp:HiddenField ID="rowid" runat="server" />
  <asp:HiddenField ID="gridname" runat="server" />
  <asp:HiddenField ID="hdnTransItemProjectID" runat="server" />
  <asp:Button ID="btnapplyamount" runat="server" Text="Apply" CssClass="hide" />
  <asp:Panel ID="crInfocontainer" runat="server" />
  <asp:HiddenField ID="CrSymbol" runat="server" />
  <asp:HiddenField ID="CrDecimalSeperator" runat="server" />
  <asp:HiddenField ID="CrGroupSeperator" runat="server" />
  <asp:HiddenField ID="AODateFormat" runat="server" />
  <asp:HiddenField ID="crTestValue" runat="server" />
</form>
</body>
</html>
