<%@ Page Language="C#" AutoEventWireup="false" Inherits="ElriTec.ProjectSearch" %>
<%@ Register TagPrefix="uc" TagName="DateTimeRangeSelector" Src="~/DateTimeRangeSelector.ascx" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>ProjectSearch</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script></head>
<body>
<form id="form1" runat="server">
  <asp:LinkButton ID="lnkPrint" runat="server" Text="lnkPrint" />
  <asp:Panel ID="PanelTop" runat="server">
    <asp:Label ID="Label2" runat="server" />
    <asp:Button ID="Button1" runat="server" Text="Button1" />
    <asp:Button ID="Button2" runat="server" Text="Button2" />
  </asp:Panel>
  <asp:Panel ID="pnlmain" runat="server">
  <asp:Panel ID="panelProjSearch1" runat="server">
    <asp:Label ID="lblProjNo" runat="server" />
    <asp:TextBox ID="txtproject_number" runat="server" />
    <asp:Label ID="Label14" runat="server" />
    <asp:TextBox ID="txtproject_name" runat="server" />
    <asp:Label ID="lblProjType" runat="server" />
    <asp:TextBox ID="txtclc_project_type_name" runat="server" />
    <asp:Label ID="lblProjStatus" runat="server" />
    <asp:TextBox ID="txtstatus" runat="server" />
  </asp:Panel>
  <asp:Panel ID="Panel5" runat="server">
    <asp:CheckBox ID="chkflag_billable" runat="server" />
    <asp:CheckBox ID="chkflag_rfp" runat="server" />
    <asp:CheckBox ID="chkflag_internal" runat="server" />
    <asp:Label ID="lblPrincipal" runat="server" />
    <asp:TextBox ID="txtprinciple_id" runat="server" />
    <asp:Label ID="lblProjLeader" runat="server" />
    <asp:TextBox ID="txtproject_leader_id" runat="server" />
    <asp:Label ID="lblBillingOriginator" runat="server" />
    <asp:TextBox ID="txtoriginator_id" runat="server" />
    <asp:Label ID="lblBillingClient" runat="server" />
    <asp:TextBox ID="txtcontact_id" runat="server" />
    <asp:Label ID="lblDepartment" runat="server" />
    <asp:TextBox ID="txtdepartment" runat="server" />
  </asp:Panel>
  <asp:Panel ID="panelSearch2" runat="server">
    <asp:Label ID="lblAddress1" runat="server" />
    <asp:TextBox ID="txtproject_address1_ft" runat="server" />
    <asp:Label ID="Label3" runat="server" />
    <asp:TextBox ID="txtproject_address2_ft" runat="server" />
    <asp:Label ID="Label4" runat="server" />
    <asp:TextBox ID="txtproject_city_ft" runat="server" />
    <asp:Label ID="Label11" runat="server" />
    <asp:TextBox ID="txtproject_zip_ft" runat="server" />
    <asp:Label ID="Label5" runat="server" />
    <asp:TextBox ID="txtproject_state_ft" runat="server" />
    <asp:Label ID="Label1" runat="server" />
    <asp:TextBox ID="txtproject_country_ft" runat="server" />
    <asp:Label ID="Label6" runat="server" />
    <asp:TextBox ID="txtmisc_ft" runat="server" />
    <asp:Label ID="Label7" runat="server" />
    <asp:TextBox ID="txtconstruction_cost_ft" runat="server" />
    <asp:Label ID="Label8" runat="server" />
    <asp:TextBox ID="txtprojectfunctioncode_fm" runat="server" />
    <asp:TextBox ID="txtprojectfunctiondesc_fm" runat="server" />
    <asp:Label ID="Label9" runat="server" />
    <asp:TextBox ID="txtprojectprofilecode_fm" runat="server" />
    <asp:TextBox ID="txtprojectprofiledesc_fm" runat="server" />
    <asp:Label ID="Label27" runat="server" />
    <asp:DropDownList ID="ddlCustomField_type_id" runat="server" />
    <asp:TextBox ID="txtfield_value_ft" runat="server" />
  </asp:Panel>
  <asp:Panel ID="panelProjSearch3" runat="server">
    <asp:Label ID="Label10" runat="server" />
    <uc:DateTimeRangeSelector ID="drsstart_date_ft" runat="server" />
    <asp:Label ID="Label22" runat="server" />
    <uc:DateTimeRangeSelector ID="drscompletion_date_ft" runat="server" />
    <asp:Label ID="Label19" runat="server" />
    <asp:TextBox ID="txtjob_code_name_ft" runat="server" />
    <asp:Label ID="Label12" runat="server" />
    <asp:TextBox ID="txtphase_name_ft" runat="server" />
    <asp:Label ID="Label13" runat="server" />
    <asp:Label ID="Label18" runat="server" />
    <asp:Label ID="Label23" runat="server" />
    <asp:CheckBox ID="chkflag_approve_slips_ft" runat="server" />
    <asp:CheckBox ID="chkflag_active_ft" runat="server" />
    <asp:TextBox ID="txtproject_team_id_ft" runat="server" />
    <asp:TextBox ID="txtmember_role_ft" runat="server" />
    <asp:TextBox ID="txtbill_rate_ft" runat="server" />
    <asp:Label ID="Label15" runat="server" />
    <asp:Label ID="Label16" runat="server" />
    <asp:Label ID="Label17" runat="server" />
    <asp:CheckBox ID="chkis_default_ft" runat="server" />
    <asp:TextBox ID="txtcontact_id_ft" runat="server" />
    <asp:TextBox ID="txtcontact_role_ft" runat="server" />
  </asp:Panel>
  <asp:Panel ID="panelProjSearch4" runat="server">
    <asp:Label ID="Label20" runat="server" />
    <asp:TextBox ID="txtinvoice_method_ft" runat="server" />
    <asp:CheckBox ID="chkflag_slip_approval" runat="server" />
    <asp:Label ID="Label21" runat="server" />
    <asp:TextBox ID="txtpayment_terms_ft" runat="server" />
    <asp:Label ID="Label26" runat="server" />
    <asp:TextBox ID="txtinterest_terms_ft" runat="server" />
    <asp:CheckBox ID="chkflag_use_taks_for_time" runat="server" />
  </asp:Panel>
  </asp:Panel>
  <asp:Panel ID="panel1" runat="server">
    <asp:Button ID="btnextend" runat="server" Text="btnextend" />
    <asp:Button ID="btnreduce" runat="server" Text="btnreduce" />
    <asp:Button ID="btnsearch" runat="server" Text="btnsearch" />
  </asp:Panel>
</form>
</body>
</html>
