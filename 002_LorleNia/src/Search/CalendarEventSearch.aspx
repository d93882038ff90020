<%@ Page Language="C#" AutoEventWireup="false" Inherits="LorleNia.CalendarEventSearch" %>
<%@ Register TagPrefix="uc" TagName="DateTimeRangeSelector" Src="~/DateTimeRangeSelector.ascx" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>CalendarEventSearch</title>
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
    <asp:Panel ID="panelCalEventSearch" runat="server">
      <asp:Label ID="Label10" runat="server" Text="Project Number" />
      <asp:TextBox ID="txtproject_number_fm" runat="server" />
      <asp:Label ID="Label1" runat="server" Text="Project Name" />
      <asp:TextBox ID="txtproject_name_fm" runat="server" />
      <asp:Label ID="Label12" runat="server" Text="Start Datetime" />
      <uc:DateTimeRangeSelector ID="drsstart_datetime" runat="server" />
      <asp:Label ID="Label2" runat="server" Text="Name" />
      <asp:TextBox ID="txtname" runat="server" />
      <asp:Label ID="Label3" runat="server" Text="Name" />
      <asp:TextBox ID="txtname_fm" runat="server" />
      <asp:Label ID="Label4" runat="server" Text="Duration" />
      <asp:TextBox ID="txtduration" runat="server" />
      <asp:Label ID="Label5" runat="server" Text="Created By" />
      <asp:TextBox ID="txtcreated_by_id" runat="server" />
      <asp:Label ID="Label6" runat="server" Text="Event Status" />
      <asp:TextBox ID="txtclc_eventstatus" runat="server" />
      <asp:Label ID="Label9" runat="server" />
      <asp:CheckBox ID="chkflag_for_search_ft" runat="server" Text="For Search" />
      <asp:Label ID="Label11" runat="server" Text="User Name" />
      <asp:TextBox ID="txtclc_user_name_ft" runat="server" />
      <asp:Label ID="Label8" runat="server" Text="Description" />
      <asp:TextBox ID="txtdescription" runat="server" />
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
