<%@ Page Language="C#" AutoEventWireup="false" Inherits="ElriTec.Contact_Invoice" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Contact_Invoice</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script>
<style>.hide { display: none; }</style>
<script type="text/javascript">
  // E-mails the selected invoices to their clients (the page posts back as "sendEmails").
  function sendEmails() { __doPostBack("sendEmails", ""); }
</script>
</head>
<body>
<form id="form1" runat="server">
  <%-- The code registers scripts through ScriptManager, which under Mono needs one on the page. --%>
  <asp:ScriptManager ID="ScriptManagerStartup" runat="server" />
  <asp:Label ID="Label1" runat="server" />
  <asp:TextBox ID="InvoiceFilter_FromDate" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label2" runat="server" />
  <asp:TextBox ID="InvoiceFilter_ToDate" runat="server" AutoPostBack="true" />
  <asp:ImageButton ID="clr_filter" runat="server" AlternateText="clr_filter" />
  <asp:Label ID="Label3" runat="server" />
  <asp:DropDownList ID="dd_Invoice_projectfilter" runat="server" AutoPostBack="true" />
  <asp:LinkButton ID="lnkList" runat="server" Text="lnkList" />
  <asp:LinkButton ID="lnkFind" runat="server" Text="lnkFind" />
  <asp:LinkButton ID="lnkPrintClientStatement" runat="server" Text="lnkPrintClientStatement" />
  <a id="lnkEmail" href="#" onclick="sendEmails(); return false;">E-mail</a>
  <asp:DataGrid ID="grid_invoice" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowSorting="true" ShowFooter="true">
    <Columns>
      <asp:BoundColumn DataField="invoice_id" ItemStyle-CssClass="hide" HeaderStyle-CssClass="hide" FooterStyle-CssClass="hide" />
      <asp:TemplateColumn>
        <ItemTemplate><input type="checkbox" id="chkSelect" runat="server" /><asp:HiddenField ID="invoiceid" runat="server" Value='<%# Eval("invoice_id") %>' /><asp:ImageButton ID="cmd_detail" runat="server" AlternateText="Open" /></ItemTemplate>
        <FooterTemplate>Account balance <asp:TextBox ID="txtAcctBalValue" runat="server" ReadOnly="true" /> Retainer <asp:TextBox ID="txtRetBal" runat="server" ReadOnly="true" /></FooterTemplate>
      </asp:TemplateColumn>
      <asp:BoundColumn DataField="invoice_date" HeaderText="Date" SortExpression="invoice_date" />
      <asp:BoundColumn DataField="invoice_number" HeaderText="Invoice #" SortExpression="invoice_number" />
      <asp:BoundColumn DataField="project_number" HeaderText="Project #" SortExpression="project_number" />
      <asp:BoundColumn DataField="project_name" HeaderText="Project Name" SortExpression="project_name" />
      <asp:BoundColumn DataField="invoice_method" HeaderText="Method" SortExpression="invoice_method" />
      <asp:TemplateColumn HeaderText="Amount" SortExpression="amount"><ItemTemplate><%# Eval("amount") %></ItemTemplate><FooterTemplate><asp:TextBox ID="txtamount" runat="server" ReadOnly="true" /></FooterTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Paid" SortExpression="paid"><ItemTemplate><%# Eval("paid") %></ItemTemplate><FooterTemplate><asp:TextBox ID="txtpaid" runat="server" ReadOnly="true" /></FooterTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Balance" SortExpression="balance"><ItemTemplate><%# Eval("balance") %></ItemTemplate><FooterTemplate><asp:TextBox ID="txtbalance" runat="server" ReadOnly="true" /></FooterTemplate></asp:TemplateColumn>
    </Columns>
  </asp:DataGrid>
  <asp:DropDownList ID="ddlAssignProject" runat="server" />
  <asp:Button ID="btnProjectOk" runat="server" Text="btnProjectOk" />
  <asp:Button ID="btnProjectCancel" runat="server" Text="btnProjectCancel" />
  <asp:HiddenField ID="hdn_project_Id" runat="server" />
  <asp:HiddenField ID="hdnCanCreateInv" runat="server" />
</form>
</body>
</html>
