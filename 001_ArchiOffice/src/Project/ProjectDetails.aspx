<%@ Page Language="C#" AutoEventWireup="false" EnableEventValidation="false" Inherits="ArchiOffice.ProjectAddress" %>
<%@ Register TagPrefix="ao" Namespace="ArchiOffice" Assembly="ArchiOffice" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Project details</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script>
<script type="text/javascript">
  // A job code's box ticked or cleared in its tree posts the change.
  function _TreeCheckBoxPostBack() {
    var t = window.event ? window.event.target : null;
    if (t && t.type == 'checkbox') __doPostBack('treeviewJobCodes_TreeNodeCheckChanged', '');
  }
  // The department picked from its list is kept without the list's id part ("name |. id").
  function _hids() {
    var box = document.getElementById('txtDepartment');
    if (box.value.indexOf('|.') >= 0) box.value = box.value.split('|.')[0].trim();
  }
  function checkIfNodehasInvoice(msg) { alert(msg); }
  // A sub-phase of a phase in use: confirmed, the sub-phase is added and takes the phase's tasks and budget.
  function checkAddSub(msg) { if (confirm(msg)) __doPostBack('fp_addSubPhase', ''); }
  function AlertProjectTeamMemberDelete() {
    alert('This team member has already contributed information to the project and cannot be deleted.\nYou can make the team member inactive on the project instead.');
  }
  // Move a team member: the first row's Move picks it (sort order^member id), the second row's Move swaps the two.
  function fpPickMove(link) {
    var row = link.closest('tr');
    if (document.getElementById('hdnSortOrderFirst').value != '') return true;
    document.getElementById('hdnSortOrderFirst').value = row.cells[4].textContent.trim() + '^' + row.cells[0].textContent.trim();
    alert('Now click Move on the team member to swap with.');
    return false;
  }
  // Active/Inactive: the members clicked in the list (their ids, joined by ^).
  document.addEventListener('click', function (e) {
    var row = e.target.closest('#grid_active tr');
    if (!row || row.rowIndex == 0) return;
    row.classList.toggle('picked');
    row.style.backgroundColor = row.classList.contains('picked') ? '#c8d8f0' : '';
    var picked = document.querySelectorAll('#grid_active tr.picked'), ids = [];
    for (var i = 0; i < picked.length; i++) ids.push(picked[i].cells[0].textContent.trim());
    document.getElementById('hdnActiveInactive').value = ids.join('^');
  });
</script>
</head>
<body>
<form id="form1" runat="server">
  <div id="divMessage"></div>
  <asp:ScriptManager ID="ScriptManager1" runat="server" />
  <asp:Panel ID="pnlbox" runat="server" />
  <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
  <asp:TextBox ID="txtPrjNo" runat="server" />
  <asp:Panel ID="divProjectDetail" runat="server" />
  <asp:Panel ID="pnlProjectDetail" runat="server" />
  <asp:Label ID="Label1" runat="server" />
  <asp:Label ID="Label14" runat="server" />
  <asp:TextBox ID="txtPrjName" runat="server" />
  <asp:Label ID="Label15" runat="server" />
  <asp:DropDownList ID="ddPrjType" runat="server" />
  <asp:Label ID="lblDepartment" runat="server" />
  <asp:TextBox ID="txtDepartment" runat="server" />
  <asp:Label ID="Label17" runat="server" />
  <asp:DropDownList ID="ddPrjStatus" runat="server" />
  <asp:Label ID="Label20" runat="server" />
  <asp:Panel ID="Panel5" runat="server" />
  <asp:RadioButton ID="radBillable" runat="server" GroupName="ptype" Text="Billable" />
  <asp:RadioButton ID="radRFP" runat="server" GroupName="ptype" Text="RFP" />
  <asp:RadioButton ID="radInternal" runat="server" GroupName="ptype" Text="Internal" />
  <asp:Panel ID="pnlAddress" runat="server" />
  <asp:Button ID="btnUseBillingClient" runat="server" Text="btnUseBillingClient" />
  <asp:TextBox ID="txtAddress1" runat="server" />
  <asp:Label ID="Label7" runat="server" />
  <asp:TextBox ID="txtAddress2" runat="server" />
  <asp:TextBox ID="txtCity" runat="server" />
  <asp:TextBox ID="txtState" runat="server" />
  <asp:TextBox ID="txtCountry" runat="server" />
  <asp:Label ID="Label2" runat="server" />
  <asp:Label ID="Label3" runat="server" />
  <asp:Label ID="Label5" runat="server" />
  <asp:Label ID="Label6" runat="server" />
  <asp:TextBox ID="txtZip" runat="server" />
  <asp:Label ID="Label4" runat="server" />
  <asp:Panel ID="pnlKeyPeople" runat="server" />
  <asp:LinkButton ID="btnBillingClient" runat="server" Text="btnBillingClient" />
  <asp:TextBox ID="txtBillClient" runat="server" />
  <asp:Button ID="btnReassign" runat="server" Text="btnReassign" />
  <asp:Label ID="Label10" runat="server" />
  <asp:TextBox ID="txtOriginator" runat="server" />
  <asp:ImageButton ID="cmdClearOriginator" runat="server" AlternateText="cmdClearOriginator" />
  <asp:Label ID="Label19" runat="server" />
  <asp:TextBox ID="txtPrincipal" runat="server" />
  <asp:ImageButton ID="cmdClearPrincipal" runat="server" AlternateText="cmdClearPrincipal" />
  <asp:Label ID="Label18" runat="server" />
  <asp:TextBox ID="txtProjectLeader" runat="server" />
  <asp:ImageButton ID="cmdClearLeader" runat="server" AlternateText="cmdClearLeader" />
  <asp:LinkButton ID="lnkhelp" runat="server" Text="lnkhelp" />
  <asp:LinkButton ID="lnkPrint" runat="server" Text="lnkPrint" />
  <asp:LinkButton ID="lnkbtnAssignEmployee" runat="server" Text="lnkbtnAssignEmployee" />
  <asp:LinkButton ID="btnAssignTeam" runat="server" Text="btnAssignTeam" />
  <asp:LinkButton ID="btnupdaterates" runat="server" Text="btnupdaterates" />
  <ao:MonoDataGrid ID="grid" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundColumn DataField="project_member_id" />
      <asp:BoundColumn DataField="clc_user_name" HeaderText="Member" />
      <asp:BoundColumn DataField="user_id" />
      <asp:TemplateColumn HeaderText="Role"><ItemTemplate><asp:TextBox ID="txtRole" runat="server" Text='<%# Eval("member_role") %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:BoundColumn DataField="sort_order" />
      <asp:TemplateColumn HeaderText="Bill rate"><ItemTemplate><asp:TextBox ID="txtBillRate" runat="server" Text='<%# Eval("bill_rate") %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Active"><ItemTemplate><asp:CheckBox ID="chkFlagActive" runat="server" Checked='<%# Convert.ToString(Eval("flag_active")) == "1" %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Approves slips"><ItemTemplate><asp:CheckBox ID="chkFlagApproveslips" runat="server" Checked='<%# Convert.ToString(Eval("flag_approve_slips")) == "1" %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn><ItemTemplate><asp:LinkButton ID="lnkUpdate" runat="server" CommandName="Update" Text="Save" /> <asp:ImageButton ID="lnkDelete" runat="server" CommandName="Delete" AlternateText="Delete" /> <asp:LinkButton ID="lnkMove" runat="server" CommandName="Moveupdown" Text="Move" OnClientClick="return fpPickMove(this);" /></ItemTemplate></asp:TemplateColumn>
    </Columns>
  </ao:MonoDataGrid>
  <asp:LinkButton ID="lnkbtnSavePhases" runat="server" Text="lnkbtnSavePhases" />
  <asp:LinkButton ID="linkAddMainphase" runat="server" Text="linkAddMainphase" />
  <asp:LinkButton ID="linkAddChildPhase" runat="server" Text="linkAddChildPhase" />
  <asp:LinkButton ID="lnkbtnDeletePhases" runat="server" Text="lnkbtnDeletePhases" />
  <asp:LinkButton ID="lnkPhaseMoveup" runat="server" Text="lnkPhaseMoveup" />
  <asp:LinkButton ID="lnkPhaseMoveDown" runat="server" Text="lnkPhaseMoveDown" />
  <asp:Panel ID="pnlphaseTop" runat="server" />
  <asp:Label ID="labelphasetemp" runat="server" />
  <img id="cmdLoadDefaults" runat="server" />
  <asp:Label ID="labelphasemail" runat="server" />
  <asp:ImageButton ID="cmdAddRoot" runat="server" AlternateText="cmdAddRoot" />
  <asp:Label ID="labelphasesub" runat="server" />
  <asp:ImageButton ID="cmdAddChild" runat="server" AlternateText="cmdAddChild" />
  <asp:Label ID="Label11" runat="server" />
  <asp:ImageButton ID="imgbtnDeletePhases" runat="server" AlternateText="imgbtnDeletePhases" />
  <asp:ImageButton ID="imgbtnSavePhases" runat="server" AlternateText="imgbtnSavePhases" />
  <asp:TextBox ID="txtPhaseDetails" runat="server" />
  <asp:TextBox ID="txtBudgetHrs" runat="server" />
  <asp:CheckBox ID="chkCap" runat="server" />
  <asp:Label ID="Label12" runat="server" />
  <asp:Label ID="Label27" runat="server" />
  <asp:TextBox ID="txtStartDate" runat="server" />
  <asp:Label ID="Label28" runat="server" />
  <asp:TextBox ID="txtEndDate" runat="server" />
  <asp:Label ID="Label8" runat="server" />
  <asp:TextBox ID="txtParentPhase" runat="server" />
  <asp:ImageButton ID="cmdClearPhaseParent" runat="server" AlternateText="cmdClearPhaseParent" />
  <asp:CheckBox ID="chkActive" runat="server" />
  <asp:CheckBox ID="chkHourly" runat="server" />
  <ao:MonoDataGrid ID="gridCheckList" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundColumn DataField="project_phase_job_code_id" />
      <asp:TemplateColumn HeaderText="Assigned"><ItemTemplate><asp:CheckBox ID="chkAssignedFlag" runat="server" Checked='<%# Convert.ToString(Eval("assigned_flag")) == "1" %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:BoundColumn DataField="job_code_name" HeaderText="Job code" />
      <asp:BoundColumn DataField="project_job_code_id" Visible="false" />
    </Columns>
  </ao:MonoDataGrid>
  <asp:TreeView ID="treeviewPhases" runat="server" />
  <asp:LinkButton ID="lnkbtnSaveJobcodes" runat="server" Text="lnkbtnSaveJobcodes" />
  <asp:LinkButton ID="linkAddMainJobcode" runat="server" Text="linkAddMainJobcode" />
  <asp:LinkButton ID="linkAddChildJobcode" runat="server" Text="linkAddChildJobcode" />
  <asp:LinkButton ID="lnkbtnDeleteJobcodes" runat="server" Text="lnkbtnDeleteJobcodes" />
  <asp:LinkButton ID="lnkJobCodeMoveup" runat="server" Text="lnkJobCodeMoveup" />
  <asp:LinkButton ID="lnkJobCodeMovedown" runat="server" Text="lnkJobCodeMovedown" />
  <asp:Label ID="label9" runat="server" />
  <img id="Img1" runat="server" />
  <asp:Label ID="label16" runat="server" />
  <asp:ImageButton ID="ImageButton2" runat="server" AlternateText="ImageButton2" />
  <asp:Label ID="label23" runat="server" />
  <asp:ImageButton ID="ImageButton3" runat="server" AlternateText="ImageButton3" />
  <asp:Label ID="Label24" runat="server" />
  <asp:ImageButton ID="ImageButton4" runat="server" AlternateText="ImageButton4" />
  <asp:LinkButton ID="LinkButton13" runat="server" Text="LinkButton13" />
  <asp:ImageButton ID="ImageButton5" runat="server" AlternateText="ImageButton5" />
  <asp:LinkButton ID="LinkButton14" runat="server" Text="LinkButton14" />
  <asp:TextBox ID="txtJobCodeDetails" runat="server" />
  <asp:TextBox ID="txtBillRate" runat="server" />
  <asp:RadioButton ID="radBasic" runat="server" Checked="true" GroupName="service" Text="Basic" />
  <asp:Label ID="Label25" runat="server" />
  <asp:TextBox ID="txtJobcodeParent" runat="server" />
  <asp:ImageButton ID="cmdClearJobCodeParent" runat="server" AlternateText="cmdClearJobCodeParent" />
  <asp:Label ID="Label26" runat="server" />
  <asp:CheckBox ID="chkJovcodeActive" runat="server" />
  <asp:RadioButton ID="radAdditional" runat="server" GroupName="service" Text="Additional" />
  <ao:MonoDataGrid ID="DataGrid1" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundColumn DataField="job_code_name" />
    </Columns>
  </ao:MonoDataGrid>
  <asp:TreeView ID="treeviewJobCodes" runat="server" ShowCheckBoxes="All" />
  <div id="divJobcodes" runat="server"></div>
  <asp:Panel ID="pnlJobCodesTop" runat="server" />
  <asp:Label ID="lbljobtemp" runat="server" />
  <asp:Label ID="lbljobmain" runat="server" />
  <asp:ImageButton ID="cmdAddRootJobcode" runat="server" AlternateText="cmdAddRootJobcode" />
  <asp:Label ID="lbljobsub" runat="server" />
  <asp:ImageButton ID="cmdAddChildJobcode" runat="server" AlternateText="cmdAddChildJobcode" />
  <asp:Panel ID="pnlJobcodestreeview" runat="server" />
  <asp:Panel ID="pnljobcodesctrls" runat="server" />
  <asp:ImageButton ID="btnDeleteJobcodes" runat="server" AlternateText="btnDeleteJobcodes" />
  <asp:ImageButton ID="imgbtnSaveJobcodes" runat="server" AlternateText="imgbtnSaveJobcodes" />
  <asp:Label ID="Label111" runat="server" />
  <asp:Panel ID="Panel4" runat="server" />
  <asp:Label ID="Label13" runat="server" />
  <asp:Label ID="Label21" runat="server" />
  <asp:Label ID="Label22" runat="server" />
  <asp:DropDownList ID="ddlEmployees" runat="server" />
  <asp:Button ID="btnOk" runat="server" Text="btnOk" OnClientClick="document.getElementById('hdn_EmpId').value = document.getElementById('ddlEmployees').value;" />
  <asp:Button ID="btnCancel" runat="server" Text="btnCancel" />
  <asp:DropDownList ID="ddlTeam" runat="server" onchange="document.getElementById('hdn_TeamId').value = this.value" />
  <asp:Button ID="btnTeamOk" runat="server" Text="Add team" OnClientClick="document.getElementById('hdn_TeamId').value = document.getElementById('ddlTeam').value" />
  <asp:Button ID="btnTeamCancel" runat="server" Text="btnTeamCancel" />
  <ao:MonoDataGrid ID="grid_active" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundColumn DataField="project_member_id" />
      <asp:BoundColumn DataField="clc_user_name" HeaderText="Member" />
      <asp:BoundColumn DataField="flag_active" HeaderText="Active" />
    </Columns>
  </ao:MonoDataGrid>
  <asp:ImageButton ID="imgInfoActive" runat="server" AlternateText="imgInfoActive" />
  <asp:Button ID="btnActive" runat="server" Text="btnActive" />
  <asp:Button ID="btniInactive" runat="server" Text="btniInactive" />
  <asp:Button ID="btnActiveCancel" runat="server" Text="btnActiveCancel" />
  <asp:DropDownList ID="ddlprojectPhase" runat="server" onchange="document.getElementById('hdn_phase').value = this.value" />
  <asp:Button ID="btnPhaseOk" runat="server" Text="Add phase" OnClientClick="document.getElementById('hdn_phase').value = document.getElementById('ddlprojectPhase').value" />
  <asp:Button ID="btnPhaseCancel" runat="server" Text="btnPhaseCancel" />
  <asp:ListBox ID="listJobcodes" runat="server" onchange="document.getElementById('hdn_jobcode').value = this.value" />
  <asp:Button ID="btnjobcodeOk" runat="server" Text="Add job code" />
  <asp:Button ID="btnjobcodeCancel" runat="server" Text="btnjobcodeCancel" />
  <asp:Image ID="Image2" runat="server" />
  <asp:Button ID="btnOkInfo" runat="server" Text="btnOkInfo" />
  <asp:Image ID="Image1" runat="server" />
  <asp:Button ID="btnYes" runat="server" Text="btnYes" />
  <asp:Button ID="btnNo" runat="server" Text="btnNo" />
  <asp:Button ID="btnCancelProjectChange" runat="server" Text="btnCancelProjectChange" />
  <asp:HiddenField ID="hdnPanelToShow" runat="server" />
  <asp:HiddenField ID="hdn_phase" runat="server" />
  <asp:HiddenField ID="hdn_jobcode" runat="server" />
  <asp:HiddenField ID="hdnParentPhaseId" runat="server" />
  <asp:HiddenField ID="hdnParentJojcodeId" runat="server" />
  <asp:HiddenField ID="hdn_EmpId" runat="server" />
  <asp:HiddenField ID="hdn_TeamId" runat="server" />
  <asp:HiddenField ID="hdnCreatePhase" runat="server" />
  <asp:HiddenField ID="hdnDeletePhase" runat="server" />
  <asp:HiddenField ID="hdnJobCodeCreate" runat="server" />
  <asp:HiddenField ID="hdnCanAssignTeam" runat="server" />
  <asp:HiddenField ID="hdnTabSelected" runat="server" />
  <asp:HiddenField ID="hdnStoredProjectData" runat="server" />
  <asp:HiddenField ID="hdnSortOrderFirst" runat="server" />
  <asp:HiddenField ID="hdnSortOrderSecond" runat="server" />
  <asp:HiddenField ID="hdnSelectedPhaseNodeSortOrder" runat="server" />
  <asp:HiddenField ID="hdnSelectedJobNodeSortOrder" runat="server" />
  <asp:HiddenField ID="hdnpreVal" runat="server" />
  <asp:HiddenField ID="hdnPhaseJobcodeSlips" runat="server" />
  <asp:HiddenField ID="HiddenDepartment" runat="server" />
  <asp:HiddenField ID="HiddentxtCountry" runat="server" />
  <asp:HiddenField ID="HiddenOriginator" runat="server" />
  <asp:HiddenField ID="HiddenPrincipal" runat="server" />
  <asp:HiddenField ID="HiddenProjectLeader" runat="server" />
  <asp:HiddenField ID="hdnActiveInactive" runat="server" />
  <asp:HiddenField ID="hdnProjectType" runat="server" />
  <asp:HiddenField ID="hdnProjectTypeId" runat="server" />
  <asp:HiddenField ID="hdnDeleteJobCode" runat="server" />
  <asp:HiddenField ID="hdnUpdateProjectNo" runat="server" />
  <asp:HiddenField ID="hdnUpdateProjectName" runat="server" />
  <asp:HiddenField ID="hdnProjectNameNumber" runat="server" />
  <asp:HiddenField ID="hdnTaskReq" runat="server" />
  <asp:HiddenField ID="hdnPhaseScrollPos" runat="server" />
  <asp:HiddenField ID="hdnJobScrollPos" runat="server" />
  <asp:HiddenField ID="hdnBufferState" runat="server" />
</form>
</body>
</html>
