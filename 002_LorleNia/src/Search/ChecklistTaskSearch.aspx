<%@ Page Language="C#" AutoEventWireup="false" Inherits="LorleNia.ChecklistTaskSearch" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>ChecklistTaskSearch</title>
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
    <asp:Panel ID="panelChklistSearch1" runat="server">
      <asp:Label ID="lblProj" runat="server" Text="Project Number" />
      <asp:TextBox ID="txtproject_number_ft" runat="server" />
      <asp:TextBox ID="txtproject_Name_ft" runat="server" />
      <asp:Label ID="lblPrjType" runat="server" />
    </asp:Panel>
    <asp:Panel ID="Panel5" runat="server">
      <asp:CheckBox ID="chkflag_billable_ft" runat="server" Text="Billable" />
      <asp:CheckBox ID="chkflag_rfp_ft" runat="server" Text="Rfp" />
      <asp:CheckBox ID="chkflag_internal_ft" runat="server" Text="Internal" />
      <asp:TextBox ID="txtproject_type_id_ft" runat="server" />
      <asp:Label ID="lblProjPhase" runat="server" Text="Phase Name" />
      <asp:TextBox ID="txtphase_name_ft" runat="server" />
      <asp:Label ID="lblProjStatus" runat="server" Text="Status" />
      <asp:TextBox ID="txtstatus" runat="server" />
    </asp:Panel>
    <asp:Panel ID="Panel1" runat="server">
      <asp:Label ID="Label17" runat="server" />
      <asp:Label ID="Label9" runat="server" Text="Budget Start Date" />
      <asp:TextBox ID="txtbudget_start_date" runat="server" />
      <asp:TextBox ID="txtbudget_hours" runat="server" />
      <asp:Label ID="Label8" runat="server" />
      <asp:Label ID="Label10" runat="server" Text="Budget Complete Date" />
      <asp:TextBox ID="txtbudget_complete_date" runat="server" />
      <asp:TextBox ID="txtbudget_amount" runat="server" />
    </asp:Panel>
    <asp:Panel ID="Panel2" runat="server">
      <asp:Label ID="Label12" runat="server" />
      <asp:Label ID="Label13" runat="server" Text="Actual Start Date" />
      <asp:TextBox ID="txtclc_actual_start_date" runat="server" />
      <asp:TextBox ID="txtclc_actual_hours" runat="server" />
      <asp:Label ID="Label15" runat="server" />
      <asp:Label ID="Label16" runat="server" Text="Actual Complete Date" />
      <asp:TextBox ID="txtclc_actual_complete_date" runat="server" />
      <asp:TextBox ID="txtclc_actual_amount" runat="server" />
    </asp:Panel>
    <asp:Panel ID="Panel3" runat="server">
      <asp:Label ID="Label18" runat="server" />
      <asp:Label ID="Label19" runat="server" Text="Variance Start Date" />
      <asp:TextBox ID="txtclc_variance_start_date" runat="server" />
      <asp:Label ID="Label26" runat="server" />
      <asp:Label ID="Label25" runat="server" Text="Variance Hours" />
      <asp:TextBox ID="txtclc_variance_hours" runat="server" />
      <asp:Label ID="Label20" runat="server" />
      <asp:Label ID="Label21" runat="server" Text="Variance Complete Date" />
      <asp:TextBox ID="txtclc_variance_complete_date" runat="server" />
      <asp:TextBox ID="txtclc_variance_amount" runat="server" />
    </asp:Panel>
    <asp:Panel ID="Panel4" runat="server">
      <asp:Label ID="Label22" runat="server" Text="Percent Complete Actual" />
      <asp:TextBox ID="txtclc_percent_complete_actual" runat="server" />
      <asp:Label ID="Label24" runat="server" Text="Percent Complete Estimated" />
      <asp:TextBox ID="txtclc_percent_complete_estimated" runat="server" />
      <asp:Label ID="lblTask" runat="server" Text="Task" />
      <asp:TextBox ID="txttask" runat="server" />
      <asp:Label ID="lblTaskType" runat="server" Text="Description" />
      <asp:TextBox ID="txtdescription_ft" runat="server" />
      <asp:Label ID="lblCmpltBy" runat="server" Text="Completed By" />
      <asp:TextBox ID="txtcompleted_by_id" runat="server" />
      <asp:Label ID="lblRespUser" runat="server" Text="User" />
      <asp:TextBox ID="txtuser_id_ft" runat="server" />
      <asp:Label ID="lblRespCntct" runat="server" Text="Contact" />
      <asp:TextBox ID="txtcontact_id_ft" runat="server" />
      <asp:Label ID="lblDescr" runat="server" Text="Task Comment" />
      <asp:TextBox ID="txttask_comment" runat="server" />
      <asp:Label ID="lblExample" runat="server" />
      <asp:HiddenField ID="hdncompleted_by_id" runat="server" />
      <asp:HiddenField ID="hdncontact_id_ft" runat="server" />
      <asp:HiddenField ID="hdnuser_id_ft" runat="server" />
      <asp:HiddenField ID="hdnproject_type_id" runat="server" />
    </asp:Panel>
  </asp:Panel>
  <asp:Panel ID="panel6" runat="server">
    <asp:Button ID="btnextend" runat="server" Text="Extend" />
    <asp:Button ID="btnreduce" runat="server" Text="Reduce" />
    <asp:Button ID="btnsearch" runat="server" Text="Search" />
  </asp:Panel>
  <asp:Panel ID="crInfocontainer" runat="server" />
</form>
</body>
</html>
