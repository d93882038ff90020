<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.Contact_Transaction" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Contact_Transaction</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script>
<style>.hide { display: none; }</style>
</head>
<body>
<form id="form1" runat="server">
  <div id="Div_Notes_filter" runat="server"></div>
  <asp:Label ID="Label1" runat="server" />
  <asp:TextBox ID="TransFilter_FromDate" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label2" runat="server" />
  <asp:TextBox ID="TransFilter_ToDate" runat="server" AutoPostBack="true" />
  <asp:ImageButton ID="clr_filter" runat="server" AlternateText="clr_filter" />
  <asp:Label ID="Label3" runat="server" />
  <asp:DropDownList ID="dd_Transaction_projectfilter" runat="server" AutoPostBack="true" />
  <asp:LinkButton ID="lnkList" runat="server" Text="lnkList" />
  <asp:DataGrid ID="grid_Transaction" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowSorting="true">
    <Columns>
      <asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="cmdEdit" runat="server" AlternateText="Open" /><asp:HiddenField ID="hdntransid" runat="server" Value='<%# Eval("Transaction_id") %>' /><asp:HiddenField ID="hndprojectid" runat="server" Value='<%# Eval("project_id") %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:BoundColumn DataField="trans_no" HeaderText="Trans #" SortExpression="trans_no" />
      <asp:BoundColumn DataField="project_name" HeaderText="Project" SortExpression="project_name" />
      <asp:BoundColumn DataField="transaction_date" HeaderText="Date" SortExpression="transaction_date" />
      <asp:BoundColumn DataField="notes" HeaderText="Notes" SortExpression="notes" />
      <asp:BoundColumn DataField="PAYMENT" HeaderText="Payment" SortExpression="PAYMENT" />
      <asp:BoundColumn DataField="CREDIT" HeaderText="Credit" SortExpression="CREDIT" />
      <asp:BoundColumn DataField="Retainer" HeaderText="Retainer" SortExpression="Retainer" />
      <asp:BoundColumn DataField="REFUND" HeaderText="Refund" SortExpression="REFUND" />
    </Columns>
  </asp:DataGrid>
  <asp:Label ID="lblAcctBalance" runat="server" />
  <asp:Label ID="lnkrefundAmount" runat="server" />
  <asp:LinkButton ID="lnkrefund" runat="server" Text="lnkrefund" OnClientClick="if (document.getElementById('hdnrefunmsg').value == '0') window.open('../Billing/TransactionDetail.aspx?ContactID=' + document.getElementById('hdncontactid').value + '&TransID=New&Refund=' + document.getElementById('hdnrefundamount').value + '&RQF=CONTACT'); return false;" />
  <asp:TextBox ID="txtPayment" runat="server" />
  <asp:TextBox ID="txtCredit" runat="server" />
  <asp:TextBox ID="txtRetainer" runat="server" />
  <asp:TextBox ID="txtRefund" runat="server" />
  <asp:DropDownList ID="ddlAssignProject" runat="server" />
  <asp:Button ID="btnProjectOk" runat="server" Text="btnProjectOk" />
  <asp:Button ID="btnProjectCancel" runat="server" Text="btnProjectCancel" />
  <asp:HiddenField ID="hdn_project_Id" runat="server" />
  <asp:HiddenField ID="hdnCanCreateTran" runat="server" />
  <asp:HiddenField ID="hdnrefunmsg" runat="server" />
  <asp:HiddenField ID="hdnrefundamount" runat="server" />
  <asp:HiddenField ID="hdncontactid" runat="server" />
</form>
</body>
</html>
