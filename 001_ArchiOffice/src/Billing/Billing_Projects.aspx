<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.Billing_Projects" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Billing_Projects</title><style>.hide { display: none; }</style></head>
<body>
<form id="form1" runat="server">
  <asp:ScriptManager ID="ScriptManager1" runat="server" />
  <asp:Label ID="Label3" runat="server" />
  <asp:DropDownList ID="ddlinvmethod" runat="server" AutoPostBack="true"><asp:ListItem Value="">All</asp:ListItem><asp:ListItem>Hourly Rate</asp:ListItem><asp:ListItem>Stipulated Sum</asp:ListItem><asp:ListItem>Multiple of DSE/DPE</asp:ListItem><asp:ListItem>Percent of Construction</asp:ListItem><asp:ListItem>Unit Cost</asp:ListItem></asp:DropDownList>
  <asp:Label ID="Label5" runat="server" />
  <asp:DropDownList ID="ddlProjectStatus" runat="server" AutoPostBack="true"><asp:ListItem Value="">All</asp:ListItem><asp:ListItem Value="Active">Active</asp:ListItem><asp:ListItem Value="Inactive">Inactive</asp:ListItem></asp:DropDownList>
  <asp:Label ID="Label6" runat="server" />
  <asp:DropDownList ID="ddlslipStatus" runat="server" AutoPostBack="true"><asp:ListItem Value="0">All</asp:ListItem><asp:ListItem Value="1">Unbilled slips</asp:ListItem><asp:ListItem Value="2">Unapproved slips</asp:ListItem><asp:ListItem Value="3">Slips on hold</asp:ListItem></asp:DropDownList>
  <asp:Label ID="Label1" runat="server" />
  <asp:DropDownList ID="ddlclients" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label4" runat="server" />
  <asp:DropDownList ID="ddlleader" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label2" runat="server" />
  <asp:DropDownList ID="ddlprincipal" runat="server" AutoPostBack="true" />
  <asp:TextBox ID="startTxt" runat="server" AutoPostBack="true" />
  <asp:ImageButton ID="cmdclearfromdate" runat="server" AlternateText="cmdclearfromdate" />
  <asp:TextBox ID="toTxt" runat="server" AutoPostBack="true" />
  <asp:ImageButton ID="cmdcleartodate" runat="server" AlternateText="cmdcleartodate" />
  <asp:DropDownList ID="ddlrowsno" runat="server" AutoPostBack="true"><asp:ListItem>25</asp:ListItem><asp:ListItem>50</asp:ListItem><asp:ListItem>100</asp:ListItem></asp:DropDownList>
  <asp:LinkButton ID="lnkList" runat="server" Text="lnkList" />
  <asp:GridView ID="projectsGrd" runat="server" AutoGenerateColumns="false" AllowSorting="true" AllowPaging="true" PageSize="25">
    <Columns>
      <asp:TemplateField HeaderText="ID"><ItemTemplate><asp:Label ID="hdnpid" runat="server" CssClass="hide" Text='<%# Eval("PROJID") %>' /><asp:HiddenField ID="hdnSltd" runat="server" /></ItemTemplate></asp:TemplateField>
      <asp:BoundField DataField="Client_name" HeaderText="Client" SortExpression="Client_name" />
      <asp:BoundField DataField="project_number" HeaderText="Project #" SortExpression="project_number" />
      <asp:BoundField DataField="project_name" HeaderText="Project Name" SortExpression="project_name" />
      <asp:BoundField DataField="LASTINVDATE" HeaderText="Last Invoice" SortExpression="LASTINVDATE" DataFormatString="{0:d}" />
      <asp:BoundField DataField="Unbilled" HeaderText="Unbilled" SortExpression="Unbilled" />
      <asp:BoundField DataField="hold" HeaderText="Hold" SortExpression="hold" />
      <asp:TemplateField HeaderText="Select"><ItemTemplate><asp:CheckBox ID="chkSelect" runat="server" onclick="var r=this.closest('tr'); r.querySelector('input[name$=hdnSltd]').value=r.querySelector('input[type=checkbox]').checked;" /></ItemTemplate></asp:TemplateField>
      <asp:BoundField DataField="UnApproved" HeaderText="Unapproved" SortExpression="UnApproved" />
      <asp:BoundField DataField="invoice_method" HeaderText="Method" SortExpression="invoice_method" />
      <asp:TemplateField HeaderText="Last Invoice Amt"><ItemTemplate><asp:Label ID="lblLastInvAmt" runat="server" Text='<%# Eval("LASTINVAMNT") %>' /></ItemTemplate></asp:TemplateField>
      <asp:TemplateField HeaderText="Invoiced"><ItemTemplate><asp:Label ID="lblTotalInvAmt" runat="server" Text='<%# Eval("TINV") %>' /></ItemTemplate></asp:TemplateField>
      <asp:TemplateField HeaderText="Paid"><ItemTemplate><asp:Label ID="lblPaidAmt" runat="server" Text='<%# Eval("TPAID") %>' /></ItemTemplate></asp:TemplateField>
      <asp:BoundField DataField="flag_draft" HeaderText="Draft" SortExpression="flag_draft"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundField>
      <asp:TemplateField HeaderText="Balance"><ItemTemplate><asp:Label ID="lblTotalPaidAmt" runat="server" Text='<%# Eval("BAL") %>' /></ItemTemplate></asp:TemplateField>
    </Columns>
  </asp:GridView>
  <asp:Label ID="lblPInvTotals" runat="server" />
  <asp:Label ID="lblPinvoicedTodate" runat="server" />
  <asp:Label ID="lblPTotalPaid" runat="server" />
  <asp:Label ID="lblPBalanceDue" runat="server" />
  <asp:Label ID="lblNoPro" runat="server" />
  <asp:Label ID="lblInvTotals" runat="server" />
  <asp:Label ID="lblinvoicedTodate" runat="server" />
  <asp:Label ID="lblTotalPaid" runat="server" />
  <asp:Label ID="lblBalanceDue" runat="server" />
  <asp:TextBox ID="txtInvoiceDate" runat="server" />
  <asp:CheckBox ID="chkPreview" runat="server" />
  <asp:Button ID="btnGenerateInvoice" runat="server" Text="Generate Invoices" />
  <asp:HiddenField ID="hdnConfirm" runat="server" />
  <asp:HiddenField ID="hdnCanCreateInv" runat="server" />
  <asp:HiddenField ID="hdninvoicedate" runat="server" />
</form>
</body>
</html>
