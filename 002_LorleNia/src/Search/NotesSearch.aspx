<%@ Page Language="C#" AutoEventWireup="false" Inherits="LorleNia.NotesSearch" %>
<%@ Register TagPrefix="uc" TagName="DateTimeRangeSelector" Src="~/DateTimeRangeSelector.ascx" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>NotesSearch</title>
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
    <asp:Panel ID="panelNotesSearch" runat="server">
      <asp:Label ID="lblProjNo" runat="server" />
      <asp:Label ID="lblProjNm" runat="server" />
      <asp:Label ID="lblProjType" runat="server" Text="Project Number" />
      <asp:TextBox ID="txtproject_number_ft" runat="server" />
      <asp:TextBox ID="txtproject_name_ft" runat="server" />
      <asp:TextBox ID="txtclc_note_type" runat="server" />
      <asp:Label ID="lblContact" runat="server" Text="Contact" />
      <asp:TextBox ID="txtcontact_id_ft" runat="server" />
      <asp:Label ID="lblDesc" runat="server" Text="Note Comment" />
      <asp:TextBox ID="txtnote_comment" runat="server" />
      <asp:Label ID="lblCreatedDate" runat="server" Text="Create Date" />
      <uc:DateTimeRangeSelector ID="drscreate_date" runat="server" />
      <asp:Label ID="lblModifdate" runat="server" Text="Modify Date" />
      <uc:DateTimeRangeSelector ID="drsmodify_date" runat="server" />
      <asp:Label ID="lblCreatedBy" runat="server" Text="User Name" />
      <asp:TextBox ID="txtclc_user_name_ft" runat="server" />
      <asp:Label ID="lblModifBy" runat="server" Text="Modified By" />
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
