<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.projectInvoicesList" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>projectInvoicesList</title><style>.hide { display: none; }</style>
<script type="text/javascript">
  // The invoice row picked is shown picked while its selection posts.
  function SelectRow() {
    var row = window.event.target.closest('tr');
    if (row) row.style.backgroundColor = '#c8d8f0';
  }
</script></head>
<body>
<form id="form1" runat="server">
  <asp:GridView ID="projectinvoicesGrd" runat="server" AutoGenerateColumns="false" DataKeyNames="invoice_id" ShowFooter="true" AllowPaging="true">
    <Columns>
      <asp:TemplateField><ItemTemplate><asp:ImageButton ID="selectinvoice" runat="server" CommandName="Select" AlternateText="Select" /></ItemTemplate></asp:TemplateField>
      <asp:CheckBoxField DataField="FLAG" HeaderText="Paid" />
      <asp:BoundField DataField="invoice_date" HeaderText="Date" DataFormatString="{0:d}" />
      <asp:BoundField DataField="invoice_number" HeaderText="Invoice #" />
      <asp:TemplateField HeaderText="Method"><ItemTemplate><asp:Label ID="invoicemethod" runat="server" Text='<%# Eval("invoice_method") %>' /></ItemTemplate></asp:TemplateField>
      <asp:BoundField DataField="CAP" HeaderText="Cap" DataFormatString="{0:N2}" />
      <asp:BoundField DataField="NOCAP" HeaderText="No Cap" DataFormatString="{0:N2}" />
      <asp:BoundField DataField="EXP" HeaderText="Expenses" DataFormatString="{0:N2}" />
      <asp:BoundField DataField="ADJUST" HeaderText="Adjustment" DataFormatString="{0:N2}" />
      <asp:BoundField DataField="INTEREST" HeaderText="Interest" DataFormatString="{0:N2}" />
      <asp:BoundField DataField="TAX" HeaderText="Tax" DataFormatString="{0:N2}" />
      <asp:BoundField DataField="TOTAL" HeaderText="Total" DataFormatString="{0:N2}" />
      <asp:TemplateField><ItemTemplate><asp:Label ID="islock" runat="server" CssClass="hide" Text='<%# Eval("Lock Icon") %>' /><asp:Image ID="imglock" runat="server" AlternateText="Exported" /></ItemTemplate></asp:TemplateField>
    </Columns>
  </asp:GridView>
</form>
</body>
</html>
