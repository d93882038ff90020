<%@ Page Language="C#" AutoEventWireup="false" Inherits="ElriTec.ProjectTransaction" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>ProjectTransaction</title><style>.hide { display: none; }</style></head>
<body>
<form id="form1" runat="server">
  <%-- The code registers scripts through ScriptManager, which under Mono needs one on the page. --%>
  <asp:ScriptManager ID="ScriptManagerStartup" runat="server" />
  <asp:TextBox ID="billingclientTxt" runat="server" />
  <asp:Label ID="lbl" runat="server" />
  <asp:TextBox ID="transactionfromdateTxt" runat="server" AutoPostBack="true" />
  <asp:ImageButton ID="cmdclearfromdate" runat="server" AlternateText="cmdclearfromdate" />
  <asp:Label ID="Label1" runat="server" />
  <asp:TextBox ID="transactiontodateTxt" runat="server" AutoPostBack="true" />
  <asp:ImageButton ID="cmdcleartodate" runat="server" AlternateText="cmdcleartodate" />
  <a id="lnkCreateInv" runat="server" href="#">lnkCreateInv</a>
  <a id="lnkDeleteDraft" runat="server" href="#">lnkDeleteDraft</a>
  <a id="lnkFinDraft" runat="server" href="#">lnkFinDraft</a>
  <asp:LinkButton ID="lnkcmd_mylist" runat="server" Text="lnkcmd_mylist" />
  <asp:GridView ID="projecttransactionGrd" runat="server" AutoGenerateColumns="false" AllowSorting="true" AllowPaging="true" PageSize="50" ShowFooter="true">
    <Columns>
      <asp:BoundField DataField="transaction_date" HeaderText="Date" SortExpression="transaction_date" DataFormatString="{0:d}" />
      <asp:BoundField DataField="invoice_number" HeaderText="Invoice #" SortExpression="invoice_number" />
      <asp:BoundField DataField="notes" HeaderText="Notes" SortExpression="notes" />
      <asp:TemplateField HeaderText="Payment"><ItemTemplate><%# Eval("Payment", "{0:N2}") %></ItemTemplate><FooterTemplate><asp:Label ID="lblTotalPayment" runat="server" /></FooterTemplate></asp:TemplateField>
      <asp:TemplateField HeaderText="Credit"><ItemTemplate><%# Eval("Credit", "{0:N2}") %></ItemTemplate><FooterTemplate><asp:Label ID="lblTotalCredit" runat="server" /></FooterTemplate></asp:TemplateField>
      <asp:TemplateField HeaderText="Retainer"><ItemTemplate><%# Eval("Retainer", "{0:N2}") %></ItemTemplate><FooterTemplate><asp:Label ID="lblTotalRetainer" runat="server" /></FooterTemplate></asp:TemplateField>
      <asp:TemplateField HeaderText="Refund"><ItemTemplate><%# Eval("Refund", "{0:N2}") %></ItemTemplate><FooterTemplate><asp:Label ID="lblTotalRefund" runat="server" /></FooterTemplate></asp:TemplateField>
      <asp:TemplateField HeaderText="Lock"><ItemTemplate><asp:HiddenField ID="hndlock" runat="server" Value='<%# Eval("Lock") %>' /><asp:Image ID="imglock" runat="server" AlternateText="Exported" /></ItemTemplate><FooterTemplate><asp:Label ID="lnkrefundAmount" runat="server" Visible="false" /><asp:LinkButton ID="lnkrefund" runat="server" Text="Refund" Visible="false" /></FooterTemplate></asp:TemplateField>
    </Columns>
  </asp:GridView>
  <asp:TextBox ID="totalpaidTxt" runat="server" />
  <asp:TextBox ID="totalinvoicedTxt" runat="server" />
  <asp:TextBox ID="projectbalanceTxt" runat="server" />
  <div id="divRefund" runat="server"></div>
  <asp:TextBox ID="txtRefundAvail" runat="server" />
  <asp:TextBox ID="txtRefundApply" runat="server" />
  <asp:TextBox ID="txtRemaining" runat="server" />
  <asp:Label ID="Label39" runat="server" />
  <asp:Label ID="Label40" runat="server" />
  <asp:Label ID="Label38" runat="server" />
  <asp:TextBox ID="cutofstartdateTxt" runat="server" />
  <asp:TextBox ID="cutofenddateTxt" runat="server" />
  <asp:Label ID="Label41" runat="server" />
  <asp:TextBox ID="invoicedateTxt" runat="server" />
  <asp:Label ID="Label8" runat="server" />
  <asp:TextBox ID="txtInvNum" runat="server" />
  <asp:Button ID="invoicecancelBtn" runat="server" Text="invoicecancelBtn" />
  <asp:Button ID="btnContinue" runat="server" Text="btnContinue" />
  <asp:HiddenField ID="hdntransactionsNew" runat="server" />
  <asp:HiddenField ID="hdntransactionEdit" runat="server" />
  <asp:HiddenField ID="hdnclientid" runat="server" />
  <asp:HiddenField ID="hdnAmountToApply" runat="server" />
  <asp:HiddenField ID="hdnCanCreateInv" runat="server" />
  <asp:HiddenField ID="hdninvoicedate" runat="server" />
  <asp:HiddenField ID="hdnHelper" runat="server" />
  <asp:HiddenField ID="hdnPermitted" runat="server" Value="False" />
  <asp:HiddenField ID="hdnChkPreview" runat="server" />
  <asp:HiddenField ID="hdnInvNo" runat="server" />
  <asp:HiddenField ID="hdnCustInvNo" runat="server" />
  <asp:HiddenField ID="hdncutofstartdate" runat="server" />
  <asp:HiddenField ID="hdncutofenddate" runat="server" />
  <asp:Panel ID="crInfocontainer" runat="server" />
  <asp:HiddenField ID="CrSymbol" runat="server" />
  <asp:HiddenField ID="CrDecimalSeperator" runat="server" />
  <asp:HiddenField ID="CrGroupSeperator" runat="server" />
  <asp:HiddenField ID="AODateFormat" runat="server" />
  <asp:HiddenField ID="crTestValue" runat="server" />
</form>
<script type="text/javascript">
  // The invoice's number, offered in the box: a number typed over it is the invoice's own (custom) number.
  if (document.getElementById('btnContinue')) document.getElementById('btnContinue').addEventListener('click', function () {
    var box = document.getElementById('txtInvNum'), custom = box.value != box.defaultValue;
    document.getElementById('hdnInvNo').value = custom ? box.defaultValue : '';
    document.getElementById('hdnCustInvNo').value = custom ? box.value : '';
  });
</script>
</body>
</html>
