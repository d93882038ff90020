<%@ Page Language="C#" AutoEventWireup="false" Inherits="LorleNia.TransactionSearch" %>
<%@ Register TagPrefix="uc" TagName="DateTimeRangeSelector" Src="~/DateTimeRangeSelector.ascx" %>
<!DOCTYPE html>
<html>
<head runat="server" id="Head1"><title>TransactionSearch</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script>
</head>
<body>
<form id="form1" runat="server">
  <asp:LinkButton ID="lnkPrint" runat="server" />
  <asp:Panel ID="PanelTop" runat="server" />
  <asp:Label ID="Label7" runat="server" />
  <asp:Button ID="Button1" runat="server" />
  <asp:Button ID="Button2" runat="server" />
  <asp:Panel ID="pnlmain" runat="server">
    <asp:Panel ID="p" runat="server">
      <asp:Label ID="Label10" runat="server" Text="Transaction Date" />
      <uc:DateTimeRangeSelector ID="drstransaction_date" runat="server" />
      <asp:Label ID="Label24" runat="server" />
      <asp:CheckBox ID="chkflag_exported_to_accounting" runat="server" Text="Exported To Accounting" />
      <asp:Label ID="Label13" runat="server" Text="Amount" />
      <asp:TextBox ID="txtamount" runat="server" />
      <asp:Label ID="Label2" runat="server" />
      <asp:Label ID="Label3" runat="server" Text="Project Number" />
      <asp:TextBox ID="txtproject_number_ft" runat="server" />
      <asp:TextBox ID="txtproject_name_ft" runat="server" />
      <asp:Label ID="Label4" runat="server" Text="Contact Name" />
      <asp:TextBox ID="txtcontact_name_fm" runat="server" />
      <asp:Label ID="Label5" runat="server" Text="Transaction Type" />
      <asp:TextBox ID="txtclc_transaction_type" runat="server" />
    </asp:Panel>
  </asp:Panel>
  <asp:Panel ID="panel1" runat="server">
    <asp:Button ID="btnextend" runat="server" Text="Extend" />
    <asp:Button ID="btnreduce" runat="server" Text="Reduce" />
    <asp:Button ID="btnsearch" runat="server" Text="Search" />
  </asp:Panel>
  <asp:HiddenField ID="hdnrequistfrom" runat="server" />
</form>
</body>
</html>
