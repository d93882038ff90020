<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.BillingLabels" %>
<%@ Register TagPrefix="ao" Namespace="ArchiOffice" Assembly="ArchiOffice" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>BillingLabels</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script><style>.hide { display: none; }</style></head>
<body>
<form id="form1" runat="server">
  <div id="divMessage"></div>
  <asp:ScriptManager ID="ScriptManagerStartup" runat="server" />
  <asp:Label ID="Label12" runat="server" />
  <asp:Panel ID="Panel1" runat="server" />
  <asp:Panel ID="Panel4" runat="server" />
  <ao:MonoDataGrid ID="gridLabels" runat="server" AutoGenerateColumns="false" AllowSorting="true">
    <Columns>
      <asp:BoundColumn DataField="display_label" HeaderText="Label" SortExpression="display_label" />
      <asp:BoundColumn DataField="pref_bill_label_id" HeaderText="Id"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
      <asp:TemplateColumn HeaderText="Shown As" SortExpression="paramvalue"><ItemTemplate><asp:TextBox ID="txtLabel" runat="server" Text='<%# Eval("paramvalue") %>' /><asp:HiddenField ID="hdnRowChanged" runat="server" /></ItemTemplate></asp:TemplateColumn>
    </Columns>
  </ao:MonoDataGrid>
  <asp:Label ID="Label13" runat="server" />
  <asp:DropDownList ID="ddCategory" runat="server" AutoPostBack="true"><asp:ListItem Value="InvoiceSlips">Invoice Slips</asp:ListItem></asp:DropDownList>
  <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
  <asp:HiddenField ID="hdnBufferState" runat="server" />
</form>
</body>
</html>
