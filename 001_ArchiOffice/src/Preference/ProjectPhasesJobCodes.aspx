<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.ProjectPhasesJobCodes" %>
<%@ Register TagPrefix="ao" Namespace="ArchiOffice" Assembly="ArchiOffice" %>
<!DOCTYPE html>
<html>
<head runat="server" id="Head1"><title>ProjectPhasesJobCodes</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script><style>.hide { display: none; }</style><script type="text/javascript">
  // A job code box ticked or cleared in the tree posts back, so the phase's job codes are saved.
  function _TreeCheckBoxPostBack() { var o = window.event ? window.event.srcElement : null; if (o && o.type == 'checkbox') __doPostBack('', ''); }
</script></head>
<body>
<form id="form1" runat="server">
  <div id="divMessage"></div>
  <asp:ScriptManager ID="ScriptManagerStartup" runat="server" />
  <asp:LinkButton ID="lnkbtnSavePhases" runat="server" Text="lnkbtnSavePhases" />
  <asp:LinkButton ID="linkAddMainphase" runat="server" Text="linkAddMainphase" />
  <asp:LinkButton ID="linkAddChildPhase" runat="server" Text="linkAddChildPhase" />
  <asp:LinkButton ID="lnkbtnDeletePhases" runat="server" Text="lnkbtnDeletePhases" />
  <asp:LinkButton ID="lnkPhaseMoveUp" runat="server" Text="lnkPhaseMoveUp" />
  <asp:LinkButton ID="lnkPhaseMoveDown" runat="server" Text="lnkPhaseMoveDown" />
  <asp:LinkButton ID="linkLoadDefPhases" runat="server" Text="linkLoadDefPhases" />
  <asp:Panel ID="pnlphaseTop" runat="server" />
  <asp:Label ID="labelphasetemp" runat="server" />
  <img id="cmdLoadDefaults" runat="server" />
  <asp:Label ID="labelphasemail" runat="server" />
  <asp:ImageButton ID="cmdAddRoot" runat="server" AlternateText="cmdAddRoot" />
  <asp:Label ID="labelphasesub" runat="server" />
  <asp:ImageButton ID="cmdAddChild" runat="server" AlternateText="cmdAddChild" />
  <asp:ImageButton ID="imgbtnDeletePhases" runat="server" AlternateText="imgbtnDeletePhases" />
  <asp:ImageButton ID="imgbtnSavePhases" runat="server" AlternateText="imgbtnSavePhases" />
  <asp:Label ID="Label11" runat="server" />
  <asp:TextBox ID="txtPhaseDetails" runat="server" />
  <asp:CheckBox ID="chkActive" runat="server" />
  <asp:Label ID="Label12" runat="server" />
  <asp:TextBox ID="txtBudgetHrs" runat="server" />
  <asp:CheckBox ID="chkPhaseAdd" runat="server" />
  <asp:CheckBox ID="chkCap" runat="server" />
  <asp:CheckBox ID="chkHourly" runat="server" />
  <asp:Label ID="Label8" runat="server" />
  <asp:TextBox ID="txtParentPhase" runat="server" />
  <asp:ImageButton ID="cmdClearPhaseParent" runat="server" AlternateText="cmdClearPhaseParent" />
  <ao:MonoDataGrid ID="gridCheckList" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundColumn DataField="pref_phases_job_code_id"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
      <asp:TemplateColumn HeaderText="Assigned"><ItemTemplate><asp:CheckBox ID="chkAssignedFlag" runat="server" Checked='<%# Eval("assigned_flag").ToString() == "1" || Eval("assigned_flag").ToString() == "True" %>' /></ItemTemplate></asp:TemplateColumn>
    </Columns>
  </ao:MonoDataGrid>
  <asp:TreeView ID="treeviewPhases" runat="server" />
  <asp:LinkButton ID="lnkbtnSaveJobcodes" runat="server" Text="lnkbtnSaveJobcodes" />
  <asp:LinkButton ID="linkAddMainJobcode" runat="server" Text="linkAddMainJobcode" />
  <asp:LinkButton ID="linkAddChildJobcode" runat="server" Text="linkAddChildJobcode" />
  <asp:LinkButton ID="lnkbtnDeleteJobcodes" runat="server" Text="lnkbtnDeleteJobcodes" />
  <asp:LinkButton ID="lnkJobCodeMoveUp" runat="server" Text="lnkJobCodeMoveUp" />
  <asp:LinkButton ID="lnkJobCodeMoveDown" runat="server" Text="lnkJobCodeMoveDown" />
  <asp:LinkButton ID="linkLoadDefJobcodes" runat="server" Text="linkLoadDefJobcodes" />
  <asp:ImageButton ID="ImageButton4" runat="server" AlternateText="ImageButton4" />
  <asp:LinkButton ID="LinkButton13" runat="server" Text="LinkButton13" />
  <asp:ImageButton ID="ImageButton5" runat="server" AlternateText="ImageButton5" />
  <asp:LinkButton ID="LinkButton14" runat="server" Text="LinkButton14" />
  <asp:Label ID="Label24" runat="server" />
  <asp:TextBox ID="txtJobCodeDetails" runat="server" />
  <asp:TextBox ID="txtBillRate" runat="server" />
  <asp:CheckBox ID="chkJobAdd" runat="server" />
  <asp:RadioButton ID="radBasic" runat="server" />
  <asp:Label ID="Label25" runat="server" />
  <asp:TextBox ID="txtJobcodeParent" runat="server" />
  <asp:ImageButton ID="cmdClearJobCodeParent" runat="server" AlternateText="cmdClearJobCodeParent" />
  <asp:Label ID="Label26" runat="server" />
  <asp:CheckBox ID="chkJovcodeActive" runat="server" />
  <asp:RadioButton ID="radAdditional" runat="server" />
  <ao:MonoDataGrid ID="DataGrid1" runat="server" AutoGenerateColumns="false">
    <Columns>

    </Columns>
  </ao:MonoDataGrid>
  <ao:MonoTreeView ID="treeviewJobCodes" runat="server" ShowCheckBoxes="All" />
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
  <asp:DropDownList ID="ddlprojectPhase" runat="server" />
  <asp:Button ID="btnPhaseOk" runat="server" Text="btnPhaseOk" />
  <asp:Button ID="btnPhaseCancel" runat="server" Text="btnPhaseCancel" />
  <asp:ListBox ID="listJobcodes" runat="server" />
  <asp:Button ID="btnjobcodeOk" runat="server" Text="btnjobcodeOk" />
  <asp:Button ID="btnjobcodeCancel" runat="server" Text="btnjobcodeCancel" />
  <asp:HiddenField ID="hdn_phase" runat="server" />
  <asp:HiddenField ID="hdn_jobcode" runat="server" />
  <asp:HiddenField ID="hdnParentPhaseId" runat="server" />
  <asp:HiddenField ID="hdnParentJojcodeId" runat="server" />
  <asp:HiddenField ID="hdnCreatePhase" runat="server" />
  <asp:HiddenField ID="hdnDeletePhase" runat="server" />
  <asp:HiddenField ID="hdnJobCodeCreate" runat="server" />
  <asp:HiddenField ID="hdnDecimalSeparator" runat="server" />
  <asp:HiddenField ID="hdnPhaseScrollPos" runat="server" />
  <asp:HiddenField ID="hdnJobScrollPos" runat="server" />
  <asp:HiddenField ID="hdnBufferState" runat="server" />
</form>
</body>
</html>
