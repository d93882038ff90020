<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.BillingAccounting" %>
<%@ Register TagPrefix="ao" Namespace="ArchiOffice" Assembly="ArchiOffice" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>BillingAccounting</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script><style>.hide { display: none; }</style></head>
<body>
<form id="form1" runat="server">
  <div id="divMessage"></div>
  <asp:ScriptManager ID="ScriptManagerStartup" runat="server" />
  <asp:Label ID="Label12" runat="server" />
  <asp:ImageButton ID="btnNew" runat="server" AlternateText="btnNew" />
  <asp:ImageButton ID="btnAddRecord" runat="server" AlternateText="btnAddRecord" />
  <ao:MonoDataGrid ID="gridExpense" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundColumn DataField="account_code_id"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
      <asp:TemplateColumn HeaderText="Name"><ItemTemplate><asp:TextBox ID="txtname" runat="server" Text='<%# Eval("name") %>' /><asp:HiddenField ID="hdnRowChanged" runat="server" /></ItemTemplate></asp:TemplateColumn>
      <asp:BoundColumn DataField="code" HeaderText="Code" />
      <asp:TemplateColumn HeaderText="Price"><ItemTemplate><asp:TextBox ID="txtPrice" runat="server" Text='<%# Eval("default_amount") %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Cost"><ItemTemplate><asp:TextBox ID="txtCostRate" runat="server" Text='<%# Eval("cost_rate") %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Qty"><ItemTemplate><asp:TextBox ID="txtQuantity" runat="server" Text='<%# Eval("default_quantity") %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Reimb."><ItemTemplate><asp:CheckBox ID="chkEmpReimb" runat="server" Checked='<%# Eval("emp_reimbursable").ToString() == "1" || Eval("emp_reimbursable").ToString() == "True" %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Markup"><ItemTemplate><asp:CheckBox ID="chkMarkup" runat="server" Checked='<%# Eval("mark_up").ToString() == "1" || Eval("mark_up").ToString() == "True" %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText=""><ItemTemplate><asp:ImageButton ID="lnkDelete" runat="server" CommandName="Delete" AlternateText="Delete" /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:TemplateColumn>
      <asp:BoundColumn DataField="IsUsed"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
    </Columns>
  </ao:MonoDataGrid>
  <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
  <asp:HiddenField ID="hdnBufferState" runat="server" />
  <asp:HiddenField ID="hdnDecimalSeparator" runat="server" />
  <asp:HiddenField ID="hdnTemp" runat="server" />
  <asp:Panel ID="crInfocontainer" runat="server" />
  <asp:HiddenField ID="CrSymbol" runat="server" />
  <asp:HiddenField ID="CrDecimalSeperator" runat="server" />
  <asp:HiddenField ID="CrGroupSeperator" runat="server" />
  <asp:HiddenField ID="crTestValue" runat="server" />
</form>
</body>
</html>
