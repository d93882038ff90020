<%@ Page Language="C#" AutoEventWireup="false" Inherits="LorleNia.RFISearch" %>
<%@ Register TagPrefix="uc" TagName="DateTimeRangeSelector" Src="~/DateTimeRangeSelector.ascx" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>RFISearch</title>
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
    <asp:Panel ID="panelRFISearch" runat="server">
      <asp:Label ID="lblprojNo" runat="server" />
      <asp:Label ID="lblProjNm" runat="server" Text="Project Number" />
      <asp:TextBox ID="txtproject_number_ft" runat="server" />
      <asp:TextBox ID="txtproject_name_ft" runat="server" />
      <asp:Label ID="lblContact" runat="server" Text="Contact" />
      <asp:TextBox ID="txtcontact_id_ft" runat="server" />
      <asp:Label ID="lbldateRec" runat="server" Text="Date Received" />
      <uc:DateTimeRangeSelector ID="drsdate_received" runat="server" />
      <asp:Label ID="lblDueDate" runat="server" Text="Due Date" />
      <uc:DateTimeRangeSelector ID="drsclc_due_date" runat="server" />
      <asp:Label ID="lblDateRet" runat="server" Text="Date Returned" />
      <uc:DateTimeRangeSelector ID="drsdate_returned" runat="server" />
      <asp:Label ID="lbldesc" runat="server" Text="Description" />
      <asp:TextBox ID="txtdescription" runat="server" />
      <asp:Label ID="lblCreatedate" runat="server" />
      <asp:Label ID="lbyCreatedBy" runat="server" Text="Create Date" />
      <asp:TextBox ID="txtcreate_date" runat="server" />
      <asp:TextBox ID="txtcreated_by_id" runat="server" />
      <asp:Label ID="lblModifDate" runat="server" />
      <asp:Label ID="lblModifBy" runat="server" Text="Modify Date" />
      <asp:TextBox ID="txtmodify_date" runat="server" />
      <asp:TextBox ID="txtmodified_by_id" runat="server" />
      <asp:HiddenField ID="hdncontact_id_ft" runat="server" />
    </asp:Panel>
  </asp:Panel>
  <asp:Panel ID="panel1" runat="server">
    <asp:Button ID="btnextend" runat="server" Text="Extend" />
    <asp:Button ID="btnreduce" runat="server" Text="Reduce" />
    <asp:Button ID="btnsearch" runat="server" Text="Search" />
  </asp:Panel>
</form>
</body>
</html>
