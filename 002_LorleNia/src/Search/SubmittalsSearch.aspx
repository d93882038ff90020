<%@ Page Language="C#" AutoEventWireup="false" Inherits="LorleNia.SubmittalsSearch" %>
<%@ Register TagPrefix="uc" TagName="DateTimeRangeSelector" Src="~/DateTimeRangeSelector.ascx" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>SubmittalsSearch</title>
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
    <asp:Panel ID="leftPanelSubmittalssSearch" runat="server">
      <asp:Label ID="lblProjNo" runat="server" />
      <asp:Label ID="lblProjnm" runat="server" Text="Project Number" />
      <asp:TextBox ID="txtproject_number_ft" runat="server" />
      <asp:TextBox ID="txtproject_name_ft" runat="server" />
      <asp:Label ID="lblContact" runat="server" Text="Contact" />
      <asp:TextBox ID="txtcontact_id_ft" runat="server" />
      <asp:Label ID="lblCSI" runat="server" Text="Csi Nr I" />
      <asp:TextBox ID="txtcsi_nrI" runat="server" />
      <asp:Label ID="lblDesc" runat="server" Text="Event Description" />
      <asp:TextBox ID="txtclc_event_description" runat="server" />
      <asp:Label ID="lblResp" runat="server" Text="Responsible User" />
      <asp:TextBox ID="txtresponsible_user_id" runat="server" />
      <asp:Label ID="lblReffTo" runat="server" Text="Reffered To" />
      <asp:TextBox ID="txtreffered_to" runat="server" />
      <asp:HiddenField ID="hdncontact_id_ft" runat="server" />
    </asp:Panel>
    <asp:Panel ID="rightPanelSubmittalssSearch" runat="server">
      <asp:Label ID="lblSubNo" runat="server" />
      <asp:Label ID="lblSubType" runat="server" />
      <asp:Label ID="lblSubStatus" runat="server" Text="Submittal Nr" />
      <asp:TextBox ID="txtsubmittal_nr" runat="server" />
      <asp:TextBox ID="txtsubmittal_type_id_ft" runat="server" />
      <asp:TextBox ID="txtstatus_id_ft" runat="server" />
      <asp:Label ID="lblColorSel" runat="server" Text="Color Selected" />
      <asp:TextBox ID="txtcolor_selected" runat="server" />
      <asp:Label ID="lblMatSel" runat="server" Text="Material Selected" />
      <asp:TextBox ID="txtmaterial_selected" runat="server" />
      <asp:Label ID="lblDate" runat="server" />
      <asp:Label ID="lblRec" runat="server" />
      <asp:Label ID="lblRet" runat="server" />
      <asp:Label ID="lblRef" runat="server" />
      <asp:Label ID="lblRetToGC" runat="server" Text="Event Date" />
      <asp:TextBox ID="txtclc_event_date" runat="server" />
      <asp:TextBox ID="txtdate_returned" runat="server" />
      <asp:TextBox ID="txtdate_referred" runat="server" />
      <asp:TextBox ID="txtdate_returned_to_gc" runat="server" />
      <asp:Label ID="lblPlanned" runat="server" Text="Planned Submittal Date" />
      <asp:TextBox ID="txtplanned_submittal_date" runat="server" />
      <asp:Label ID="lblSubBy" runat="server" Text="Submitted By" />
      <asp:TextBox ID="txtsubmitted_by" runat="server" />
      <asp:Label ID="lblComments" runat="server" Text="Comments" />
      <asp:TextBox ID="txtcomments" runat="server" />
    </asp:Panel>
    <asp:Panel ID="Panel1" runat="server">
      <asp:Label ID="lblCrtDate" runat="server" Text="Create Date" />
      <uc:DateTimeRangeSelector ID="drscreate_date" runat="server" />
      <asp:Label ID="lblModifDt" runat="server" Text="Modify Date" />
      <uc:DateTimeRangeSelector ID="drsmodify_date" runat="server" />
      <asp:Label ID="lblCrtBy" runat="server" Text="Created By" />
      <asp:TextBox ID="txtcreated_by_id" runat="server" />
      <asp:Label ID="lblModifBy" runat="server" Text="Modified By" />
      <asp:TextBox ID="txtmodified_by_id" runat="server" />
    </asp:Panel>
  </asp:Panel>
  <asp:Panel ID="panel2" runat="server">
    <asp:Button ID="btnextend" runat="server" Text="Extend" />
    <asp:Button ID="btnreduce" runat="server" Text="Reduce" />
    <asp:Button ID="btnsearch" runat="server" Text="Search" />
  </asp:Panel>
</form>
</body>
</html>
