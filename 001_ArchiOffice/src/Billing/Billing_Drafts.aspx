<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.Billing_Drafts" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Billing_Drafts</title><style>.hide { display: none; }</style></head>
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
  <asp:Label ID="Label6" runat="server" />
  <asp:DropDownList ID="ddProjectLeader" runat="server" AutoPostBack="true"></asp:DropDownList>
  <asp:TextBox ID="startTxt" runat="server" AutoPostBack="true" />
  <asp:ImageButton ID="cmdclearfromdate" runat="server" AlternateText="cmdclearfromdate" />
  <asp:TextBox ID="toTxt" runat="server" AutoPostBack="true" />
  <asp:ImageButton ID="cmdcleartodate" runat="server" AlternateText="cmdcleartodate" />
  <asp:DropDownList ID="ddlrowsno" runat="server" AutoPostBack="true"><asp:ListItem>25</asp:ListItem><asp:ListItem>50</asp:ListItem><asp:ListItem>100</asp:ListItem></asp:DropDownList>
  <asp:LinkButton ID="lnkList" runat="server" Text="lnkList" />
  <a id="delAll" href="javascript:__doPostBack('delAll','')">Delete</a>
  <asp:LinkButton ID="btnFinalizeInvoice" runat="server" Text="Finalize" />
  <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
  <asp:LinkButton ID="lnkPrintAndFinalize" runat="server" Text="Print and Finalize" />
  <asp:GridView ID="draftsGrd" runat="server" AutoGenerateColumns="false" AllowSorting="true" AllowPaging="true" PageSize="50">
    <Columns>
      <asp:TemplateField HeaderText="Invoice #"><ItemTemplate><asp:Label ID="lblInvNo" runat="server" Text='<%# Eval("invoice_number") %>' /></ItemTemplate></asp:TemplateField>
      <asp:BoundField DataField="invoice_date" HeaderText="Date" SortExpression="invoice_date" DataFormatString="{0:d}" />
      <asp:BoundField DataField="project_number" HeaderText="Project #" SortExpression="project_number" />
      <asp:BoundField DataField="invoice_method" HeaderText="Method" SortExpression="invoice_method" />
      <asp:BoundField DataField="project_name" HeaderText="Project Name" SortExpression="project_name" />
      <asp:BoundField DataField="contact_name" HeaderText="Client" SortExpression="contact_name" />
      <asp:BoundField DataField="alt_invoice_number" HeaderText="Custom #" SortExpression="alt_invoice_number" />
      <asp:TemplateField HeaderText="Select"><ItemTemplate><asp:CheckBox ID="chkSelect" runat="server" /></ItemTemplate></asp:TemplateField>
      <asp:BoundField DataField="invoice_amount" HeaderText="Amount" SortExpression="invoice_amount" DataFormatString="{0:N2}" />
      <asp:BoundField DataField="invoice_id" HeaderText="ID" SortExpression="invoice_id"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundField>
      <asp:BoundField DataField="PID" HeaderText="Project ID" SortExpression="PID"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundField>
      <asp:ButtonField CommandName="Delete" Text="Delete" />
    </Columns>
  </asp:GridView>
  <asp:Label ID="lblNo" runat="server" />
  <asp:Label ID="lblTotals" runat="server" />
  <asp:HiddenField ID="hdnPrintFinalizeInvoice" runat="server" />
  <asp:HiddenField ID="hdnViewInv" runat="server" />
</form>
</body>
</html>
