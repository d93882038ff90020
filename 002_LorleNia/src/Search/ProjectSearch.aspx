<%@ Page Language="C#" AutoEventWireup="false" Inherits="LorleNia.ProjectSearch" %>
<%@ Register TagPrefix="uc" TagName="DateTimeRangeSelector" Src="~/DateTimeRangeSelector.ascx" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>ProjectSearch</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script>
</head>
<body>
<form id="form1" runat="server">
  <asp:LinkButton ID="lnkPrint" runat="server" />
  <asp:Panel ID="PanelTop" runat="server" />
  <asp:Label ID="Label2" runat="server" />
  <asp:Button ID="Button1" runat="server" />
  <asp:Button ID="Button2" runat="server" />
  <asp:Panel ID="pnlmain" runat="server">
    <asp:Panel ID="panelProjSearch1" runat="server">
      <asp:Label ID="lblProjNo" runat="server" Text="Project Number" />
      <asp:TextBox ID="txtproject_number" runat="server" />
      <asp:Label ID="Label14" runat="server" Text="Project Name" />
      <asp:TextBox ID="txtproject_name" runat="server" />
      <asp:Label ID="lblProjType" runat="server" Text="Project Type Name" />
      <asp:TextBox ID="txtclc_project_type_name" runat="server" />
      <asp:Label ID="lblProjStatus" runat="server" Text="Status" />
      <asp:TextBox ID="txtstatus" runat="server" />
    </asp:Panel>
    <asp:Panel ID="Panel5" runat="server">
      <asp:CheckBox ID="chkflag_billable" runat="server" Text="Billable" />
      <asp:CheckBox ID="chkflag_rfp" runat="server" Text="Rfp" />
      <asp:CheckBox ID="chkflag_internal" runat="server" Text="Internal" />
      <asp:Label ID="lblPrincipal" runat="server" Text="Principle" />
      <asp:TextBox ID="txtprinciple_id" runat="server" />
      <asp:Label ID="lblProjLeader" runat="server" Text="Project Leader" />
      <asp:TextBox ID="txtproject_leader_id" runat="server" />
      <asp:Label ID="lblBillingOriginator" runat="server" Text="Originator" />
      <asp:TextBox ID="txtoriginator_id" runat="server" />
      <asp:Label ID="lblBillingClient" runat="server" Text="Contact" />
      <asp:TextBox ID="txtcontact_id" runat="server" />
      <asp:Label ID="lblDepartment" runat="server" Text="Department" />
      <asp:TextBox ID="txtdepartment" runat="server" />
    </asp:Panel>
    <asp:Panel ID="panelSearch2" runat="server">
      <asp:Label ID="lblAddress1" runat="server" Text="Project Address1" />
      <asp:TextBox ID="txtproject_address1_ft" runat="server" />
      <asp:Label ID="Label3" runat="server" Text="Project Address2" />
      <asp:TextBox ID="txtproject_address2_ft" runat="server" />
      <asp:Label ID="Label4" runat="server" Text="Project City" />
      <asp:TextBox ID="txtproject_city_ft" runat="server" />
      <asp:Label ID="Label11" runat="server" Text="Project Zip" />
      <asp:TextBox ID="txtproject_zip_ft" runat="server" />
      <asp:Label ID="Label5" runat="server" Text="Project State" />
      <asp:TextBox ID="txtproject_state_ft" runat="server" />
      <asp:Label ID="Label1" runat="server" Text="Project Country" />
      <asp:TextBox ID="txtproject_country_ft" runat="server" />
      <asp:Label ID="Label6" runat="server" Text="Misc" />
      <asp:TextBox ID="txtmisc_ft" runat="server" />
      <asp:Label ID="Label7" runat="server" Text="Construction Cost" />
      <asp:TextBox ID="txtconstruction_cost_ft" runat="server" />
      <asp:Label ID="Label8" runat="server" Text="Project Function Code" />
      <asp:TextBox ID="txtprojectfunctioncode_fm" runat="server" />
      <asp:TextBox ID="txtprojectfunctiondesc_fm" runat="server" />
      <asp:Label ID="Label9" runat="server" Text="Project Profile Code" />
      <asp:TextBox ID="txtprojectprofilecode_fm" runat="server" />
      <asp:TextBox ID="txtprojectprofiledesc_fm" runat="server" />
      <asp:Label ID="Label27" runat="server" Text="Custom Field Type" />
      <asp:DropDownList ID="ddlCustomField_type_id" runat="server" />
      <asp:TextBox ID="txtfield_value_ft" runat="server" />
    </asp:Panel>
    <asp:Panel ID="panelProjSearch3" runat="server">
      <asp:Label ID="Label10" runat="server" Text="Start Date" />
      <uc:DateTimeRangeSelector ID="drsstart_date_ft" runat="server" />
      <asp:Label ID="Label22" runat="server" Text="Completion Date" />
      <uc:DateTimeRangeSelector ID="drscompletion_date_ft" runat="server" />
      <asp:Label ID="Label19" runat="server" Text="Job Code Name" />
      <asp:TextBox ID="txtjob_code_name_ft" runat="server" />
      <asp:Label ID="Label12" runat="server" Text="Phase Name" />
      <asp:TextBox ID="txtphase_name_ft" runat="server" />
      <asp:Label ID="Label13" runat="server" />
      <asp:Label ID="Label18" runat="server" />
      <asp:Label ID="Label23" runat="server" Text="Project Team" />
      <asp:CheckBox ID="chkflag_approve_slips_ft" runat="server" Text="Approve Slips" />
      <asp:CheckBox ID="chkflag_active_ft" runat="server" Text="Active" />
      <asp:TextBox ID="txtproject_team_id_ft" runat="server" />
      <asp:TextBox ID="txtmember_role_ft" runat="server" />
      <asp:TextBox ID="txtbill_rate_ft" runat="server" />
      <asp:Label ID="Label15" runat="server" />
      <asp:Label ID="Label16" runat="server" />
      <asp:Label ID="Label17" runat="server" Text="Contact" />
      <asp:CheckBox ID="chkis_default_ft" runat="server" Text="Is Default" />
      <asp:TextBox ID="txtcontact_id_ft" runat="server" />
      <asp:TextBox ID="txtcontact_role_ft" runat="server" />
    </asp:Panel>
    <asp:Panel ID="panelProjSearch4" runat="server">
      <asp:Label ID="Label20" runat="server" Text="Invoice Method" />
      <asp:TextBox ID="txtinvoice_method_ft" runat="server" />
      <asp:CheckBox ID="chkflag_slip_approval" runat="server" Text="Slip Approval" />
      <asp:Label ID="Label21" runat="server" Text="Payment Terms" />
      <asp:TextBox ID="txtpayment_terms_ft" runat="server" />
      <asp:Label ID="Label26" runat="server" Text="Interest Terms" />
      <asp:TextBox ID="txtinterest_terms_ft" runat="server" />
      <asp:CheckBox ID="chkflag_use_taks_for_time" runat="server" Text="Use Taks For Time" />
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
