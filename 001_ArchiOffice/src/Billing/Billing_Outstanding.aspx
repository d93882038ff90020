<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.Billing_Outstanding" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Billing_Outstanding</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script><style>.hide { display: none; }</style></head>
<body>
<form id="form1" runat="server">
  <%-- The code registers scripts through ScriptManager, which under Mono needs one on the page. --%>
  <asp:ScriptManager ID="ScriptManagerStartup" runat="server" />
  <asp:Label ID="Label1" runat="server" />
  <asp:DropDownList ID="ddlprojects" runat="server" AutoPostBack="true"></asp:DropDownList>
  <asp:Label ID="Label2" runat="server" />
  <asp:DropDownList ID="ddlclients" runat="server" AutoPostBack="true"></asp:DropDownList>
  <asp:Label ID="Label3" runat="server" />
  <asp:DropDownList ID="ddlinvmethod" runat="server" AutoPostBack="true"><asp:ListItem Value="">All</asp:ListItem><asp:ListItem>Hourly Rate</asp:ListItem><asp:ListItem>Stipulated Sum</asp:ListItem><asp:ListItem>Multiple of DSE/DPE</asp:ListItem><asp:ListItem>Percent of Construction</asp:ListItem><asp:ListItem>Unit Cost</asp:ListItem></asp:DropDownList>
  <asp:Label ID="Label4" runat="server" />
  <asp:DropDownList ID="ddlprincipal" runat="server" AutoPostBack="true"></asp:DropDownList>
  <asp:Label ID="Label5" runat="server" />
  <asp:DropDownList ID="ddlaging" runat="server" AutoPostBack="true"><asp:ListItem Value="0">All</asp:ListItem><asp:ListItem Value="1">0-30</asp:ListItem><asp:ListItem Value="2">31-60</asp:ListItem><asp:ListItem Value="3">61-90</asp:ListItem><asp:ListItem Value="4">Over 90</asp:ListItem></asp:DropDownList>
  <asp:TextBox ID="startTxt" runat="server" AutoPostBack="true" />
  <asp:ImageButton ID="cmdclearfromdate" runat="server" AlternateText="cmdclearfromdate" />
  <asp:TextBox ID="toTxt" runat="server" AutoPostBack="true" />
  <asp:ImageButton ID="cmdcleartodate" runat="server" AlternateText="cmdcleartodate" />
  <asp:DropDownList ID="ddlrowsno" runat="server" AutoPostBack="true"><asp:ListItem>25</asp:ListItem><asp:ListItem>50</asp:ListItem><asp:ListItem>100</asp:ListItem></asp:DropDownList>
  <asp:LinkButton ID="lnkList" runat="server" Text="lnkList" />
  <%-- E-mails the selected invoices to their clients: the page reads the postback "sendEmails" (its argument: a window for each). --%>
  <a id="lnkEmail" href="#" onclick="__doPostBack('sendEmails', 'false'); return false;">E-mail</a>
  <asp:GridView ID="outstandingGrd" runat="server" AutoGenerateColumns="false" AllowSorting="true" AllowPaging="true" PageSize="25">
    <Columns>
      <asp:BoundField DataField="PID" HeaderText="Project ID" SortExpression="PID"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundField>
      <asp:BoundField DataField="invoice_number" HeaderText="Invoice #" SortExpression="invoice_number" />
      <asp:BoundField DataField="invoice_date" HeaderText="Date" SortExpression="invoice_date" DataFormatString="{0:d}" />
      <asp:BoundField DataField="invoice_method" HeaderText="Method" SortExpression="invoice_method" />
      <asp:BoundField DataField="project_number" HeaderText="Project #" SortExpression="project_number" />
      <asp:BoundField DataField="project_name" HeaderText="Project Name" SortExpression="project_name" />
      <asp:BoundField DataField="contact_name" HeaderText="Client" SortExpression="contact_name" />
      <asp:BoundField DataField="DAYSDUE" HeaderText="Days" SortExpression="DAYSDUE" />
      <asp:BoundField DataField="AMT" HeaderText="Amount" SortExpression="AMT" DataFormatString="{0:N2}" />
      <asp:BoundField DataField="PAID" HeaderText="Paid" SortExpression="PAID" DataFormatString="{0:N2}" />
      <asp:BoundField DataField="REMAINING" HeaderText="Balance" SortExpression="REMAINING" DataFormatString="{0:N2}" />
      <asp:TemplateField HeaderText=""><ItemTemplate><asp:Image ID="cmd_MakePayments" runat="server" AlternateText="Make payment" /><input type="checkbox" id="chkSelect" runat="server" /><asp:HiddenField ID="invoiceid" runat="server" Value='<%# Eval("invoice_id") %>' /></ItemTemplate></asp:TemplateField>
    </Columns>
  </asp:GridView>
  <asp:Label ID="lblNo" runat="server" />
  <asp:Label ID="lblInvTotals" runat="server" />
  <asp:Label ID="lblTotalPaid" runat="server" />
  <asp:Label ID="lblBalanceDue" runat="server" />
  <asp:HiddenField ID="hdnViewInv" runat="server" />
</form>
</body>
</html>
