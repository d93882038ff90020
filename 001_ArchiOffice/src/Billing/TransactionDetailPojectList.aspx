<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.TransactionDetailPojectList" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>TransactionDetailPojectList</title><style>.hide { display: none; }</style></head>
<body>
<form id="TransactionDetailProjectListFrm" runat="server">
  <asp:HiddenField ID="_maintransData" runat="server" />
  <asp:GridView ID="projectsGrd" runat="server" AutoGenerateColumns="false" DataKeyNames="project_id">
    <Columns>
      <asp:TemplateField HeaderText="Project #"><ItemTemplate><asp:Label ID="projectnumberlbl" runat="server" Text='<%# Eval("project_number") %>' /></ItemTemplate></asp:TemplateField>
      <asp:TemplateField HeaderText="Project Name"><ItemTemplate><asp:Label ID="projectnamelbl" runat="server" Text='<%# Eval("project_name") %>' /></ItemTemplate></asp:TemplateField>
      <asp:BoundField DataField="clc_project_retainer_balance" HeaderText="Retainer" DataFormatString="{0:N2}" />
      <asp:BoundField DataField="clc_t_project_balance" HeaderText="Balance" DataFormatString="{0:N2}" />
      <asp:ButtonField CommandName="Select" Text="Apply" />
    </Columns>
  </asp:GridView>
  <asp:HiddenField ID="_hiddenTrans" runat="server" />
  <asp:Label ID="lblretainerbalance" runat="server" />
  <asp:Label ID="lblprojectbalance" runat="server" />
  <asp:GridView ID="transItemDetailGrd" runat="server" AutoGenerateColumns="false" DataKeyNames="transaction_item_id">
    <Columns>
      <asp:TemplateField HeaderText="Type"><ItemTemplate><asp:Label ID="transtypeLbl1" runat="server" Text='<%# Container.DataItem == null ? "" : Eval("trans_type") %>' /></ItemTemplate></asp:TemplateField>
      <asp:TemplateField HeaderText="Project #"><ItemTemplate><%# Container.DataItem == null ? "" : Eval("_tProjectnumber") %></ItemTemplate></asp:TemplateField>
      <asp:TemplateField HeaderText="Amount"><ItemTemplate><%# Container.DataItem == null ? "" : Eval("amount", "{0:N2}") %></ItemTemplate></asp:TemplateField>
      <asp:ButtonField CommandName="Select" Text="Remove" />
    </Columns>
  </asp:GridView>
  <asp:Label ID="lbltransactiontotal" runat="server" />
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
</form>
</body>
</html>
