<%@ Page Language="C#" AutoEventWireup="false" Inherits="ElriTec.ProjectInvoiceBase" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>ProjectInvoiceBase</title><style>.hide { display: none; }</style>
<script type="text/javascript">
  // The invoice ticked last is the one Preview shows.
  document.addEventListener('click', function (e) {
    var box = e.target.closest('#projectinvoicesGrd input[type=checkbox][id*=chkSelect]');
    if (box && box.checked) document.getElementById('hdnSelInvId').value = box.parentNode.querySelector('input[id*=invoiceid]').value;
  });
</script></head>
<body>
<form id="form1" runat="server">
  <%-- The code registers scripts through ScriptManager, which under Mono needs one on the page. --%>
  <asp:ScriptManager ID="ScriptManagerStartup" runat="server" />
  <asp:TextBox ID="billingclientTxt" runat="server" />
  <asp:Label ID="lbl" runat="server" />
  <asp:TextBox ID="invoicefromdateTxt" runat="server" />
  <asp:ImageButton ID="cmdclearfromdate" runat="server" AlternateText="cmdclearfromdate" />
  <asp:Label ID="Label1" runat="server" />
  <asp:TextBox ID="invoicetodateTxt" runat="server" />
  <asp:ImageButton ID="cmdcleartodate" runat="server" AlternateText="cmdcleartodate" />
  <asp:Label ID="Label3" runat="server" />
  <asp:DropDownList ID="ddlNoOfRows" runat="server" />
  <a id="lnkCreateInv" runat="server" href="#">lnkCreateInv</a>
  <a id="lnkDeleteDraft" runat="server" href="#">lnkDeleteDraft</a>
  <a id="lnkFinDraft" runat="server" href="#">lnkFinDraft</a>
  <asp:LinkButton ID="lnkList" runat="server" Text="lnkList" />
  <a id="lnkEmail" runat="server" href="#" onclick="__doPostBack('sendEmails', ''); return false;">lnkEmail</a>
  <asp:GridView ID="projectinvoicesGrd" runat="server" AutoGenerateColumns="false" DataKeyNames="invoice_id" ShowFooter="true" AllowPaging="true" AllowSorting="true">
    <Columns>
      <asp:TemplateField><ItemTemplate><input type="checkbox" id="chkSelect" runat="server" /><asp:HiddenField ID="invoiceid" runat="server" Value='<%# Eval("invoice_id") %>' /></ItemTemplate></asp:TemplateField>
      <asp:TemplateField><ItemTemplate><asp:ImageButton ID="cmdOpen" runat="server" CommandName="Select" AlternateText="Open" /></ItemTemplate></asp:TemplateField>
      <asp:CheckBoxField DataField="FLAG" HeaderText="Paid" />
      <asp:BoundField DataField="invoice_date" HeaderText="Date" SortExpression="invoice_date" DataFormatString="{0:d}" />
      <asp:BoundField DataField="invoice_number" HeaderText="Invoice #" SortExpression="invoice_number" />
      <asp:TemplateField HeaderText="Method" SortExpression="invoice_method"><ItemTemplate><asp:Label ID="invoicemethod" runat="server" Text='<%# Eval("invoice_method") %>' /></ItemTemplate></asp:TemplateField>
      <asp:BoundField DataField="CAP" HeaderText="Cap" SortExpression="CAP" DataFormatString="{0:N2}" />
      <asp:BoundField DataField="NOCAP" HeaderText="No Cap" SortExpression="NOCAP" DataFormatString="{0:N2}" />
      <asp:BoundField DataField="EXP" HeaderText="Expenses" SortExpression="EXP" DataFormatString="{0:N2}" />
      <asp:BoundField DataField="TOTAL" HeaderText="Total" SortExpression="TOTAL" DataFormatString="{0:N2}" />
      <asp:BoundField DataField="Balance" HeaderText="Balance" SortExpression="Balance" DataFormatString="{0:N2}" />
      <asp:BoundField DataField="TAX" HeaderText="Tax" SortExpression="TAX" DataFormatString="{0:N2}" />
      <asp:TemplateField><ItemTemplate><asp:Label ID="islock" runat="server" CssClass="hide" Text='<%# Eval("Lock Icon") %>' /><asp:Image ID="imglock" runat="server" AlternateText="Exported" /></ItemTemplate></asp:TemplateField>
    </Columns>
  </asp:GridView>
  <asp:LinkButton ID="rptPrintStatement" runat="server" Text="rptPrintStatement" />
  <asp:LinkButton ID="rptPrintSummary" runat="server" Text="rptPrintSummary" />
  <asp:LinkButton ID="rptPrintClientStatement" runat="server" Text="rptPrintClientStatement" />
  <asp:TextBox ID="totalpaidTxt" runat="server" />
  <asp:TextBox ID="projectbalanceTxt" runat="server" />
  <asp:Button ID="btnPreviewInvoice" runat="server" Text="btnPreviewInvoice" />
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
  <asp:HiddenField ID="hdnInvoice" runat="server" />
  <asp:HiddenField ID="hdnInvoiceEdit" runat="server" />
  <asp:HiddenField ID="hdnClientId" runat="server" />
  <asp:HiddenField ID="hdnSelInvId" runat="server" />
  <asp:HiddenField ID="hdnCanCreateInv" runat="server" />
  <asp:HiddenField ID="hdninvoicedate" runat="server" />
  <asp:HiddenField ID="hdnHelper" runat="server" />
  <asp:HiddenField ID="hdnPermitted" runat="server" Value="False" />
  <asp:HiddenField ID="hdnChkPreview" runat="server" />
  <asp:HiddenField ID="hdnInvNo" runat="server" />
  <asp:HiddenField ID="hdnCustInvNo" runat="server" />
  <asp:HiddenField ID="hdncutofstartdate" runat="server" />
  <asp:HiddenField ID="hdncutofenddate" runat="server" />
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
