<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.ProjectBugdets" %>
<%@ Register TagPrefix="ao" Namespace="ArchiOffice" Assembly="ArchiOffice" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>ProjectBugdets</title></head>
<body>
<form id="form1" runat="server">
  <asp:ScriptManager ID="ScriptManager1" runat="server" />
  <asp:TextBox ID="billingclientTxt" runat="server" />
  <asp:Label ID="Label6" runat="server" />
  <asp:DropDownList ID="ddlNoOfRows" runat="server" />
  <a id="lnkCreateInv" runat="server">lnkCreateInv</a>
  <a id="lnkDeleteDraft" runat="server">lnkDeleteDraft</a>
  <a id="lnkFinDraft" runat="server">lnkFinDraft</a>
  <asp:LinkButton ID="lnksavephase" runat="server" Text="lnksavephase" />
  <asp:LinkButton ID="lnksavejobcode" runat="server" Text="lnksavejobcode" />
  <asp:Label ID="phasenamelbl" runat="server" />
  <asp:RadioButton ID="rdobugdethour" runat="server" />
  <asp:RadioButton ID="rdobugdetrate" runat="server" />
  <asp:Label ID="Label1" runat="server" />
  <asp:Label ID="dollarhours" runat="server" />
  <asp:RadioButton ID="rdobudgetpercent" runat="server" />
  <asp:RadioButton ID="rdobudgetfee" runat="server" />
  <asp:GridView ID="GrdProjectPhase" runat="server" AutoGenerateColumns="false"><Columns><asp:TemplateField HeaderText="Phase"><ItemTemplate><asp:HiddenField ID="pid" runat="server" Value='<%# Eval("project_phase_id") %>' /><asp:Label ID="hdnParent" runat="server" Text='<%# Eval("parent_id") %>' Style="display:none" /><%# Eval("phase_name") %> <asp:CheckBox ID="chkhourlyfeeflag" runat="server" Checked='<%# Convert.ToString(Eval("flag_hourly_fee")) == "1" %>' /><asp:CheckBox ID="chkflaghourlycap" runat="server" Checked='<%# Convert.ToString(Eval("flag_hourly_cap")) == "1" %>' /><asp:CheckBox ID="chkflag_active" runat="server" Checked='<%# Convert.ToString(Eval("flag_active")) == "1" %>' /> %<input type="text" value='<%# Eval("budget_percent") %>' onchange="this.nextSibling.value = this.value" /><asp:HiddenField ID="hiddenbugdetpercent" runat="server" Value='<%# Eval("budget_percent") %>' /> hours <input type="text" value='<%# Eval("budget_hours") %>' onchange="this.nextSibling.value = this.value" /><asp:HiddenField ID="hiddenbugdethours" runat="server" Value='<%# Eval("budget_hours") %>' /> rate <input type="text" value='<%# Eval("budget_rate") %>' onchange="this.nextSibling.value = this.value" /><asp:HiddenField ID="hiddenbugdetrate" runat="server" Value='<%# Eval("budget_rate") %>' /> fixed <input type="text" value='<%# Eval("budget_fees_fixed") %>' onchange="this.nextSibling.value = this.value" /><asp:HiddenField ID="hiddenbugdetfeefixed" runat="server" Value='<%# Eval("budget_fees_fixed") %>' /> hourly <input type="text" value='<%# Eval("budget_fees_hourly") %>' onchange="this.nextSibling.value = this.value" /><asp:HiddenField ID="hiddenbugdetfeehourly" runat="server" Value='<%# Eval("budget_fees_hourly") %>' /><asp:HiddenField ID="hdnExpanded" runat="server" Value='<%# Eval("node_expanded") %>' /><asp:HiddenField ID="hdnStartDate" runat="server" Value='<%# Eval("start_date") %>' /><asp:HiddenField ID="hdnEndDate" runat="server" Value='<%# Eval("end_date") %>' /><asp:GridView ID="GrdProjectPhase1" runat="server" AutoGenerateColumns="false" ShowHeader="false" OnRowDataBound="ProjectPhaseGrdN_RowBound"><Columns><asp:TemplateField HeaderText="Phase"><ItemTemplate><asp:HiddenField ID="pid" runat="server" Value='<%# Eval("project_phase_id") %>' /><asp:Label ID="hdnParent" runat="server" Text='<%# Eval("parent_id") %>' Style="display:none" /><%# Eval("phase_name") %> <asp:CheckBox ID="chkhourlyfeeflag" runat="server" Checked='<%# Convert.ToString(Eval("flag_hourly_fee")) == "1" %>' /><asp:CheckBox ID="chkflaghourlycap" runat="server" Checked='<%# Convert.ToString(Eval("flag_hourly_cap")) == "1" %>' /><asp:CheckBox ID="chkflag_active" runat="server" Checked='<%# Convert.ToString(Eval("flag_active")) == "1" %>' /> %<input type="text" value='<%# Eval("budget_percent") %>' onchange="this.nextSibling.value = this.value" /><asp:HiddenField ID="hiddenbugdetpercent" runat="server" Value='<%# Eval("budget_percent") %>' /> hours <input type="text" value='<%# Eval("budget_hours") %>' onchange="this.nextSibling.value = this.value" /><asp:HiddenField ID="hiddenbugdethours" runat="server" Value='<%# Eval("budget_hours") %>' /> rate <input type="text" value='<%# Eval("budget_rate") %>' onchange="this.nextSibling.value = this.value" /><asp:HiddenField ID="hiddenbugdetrate" runat="server" Value='<%# Eval("budget_rate") %>' /> fixed <input type="text" value='<%# Eval("budget_fees_fixed") %>' onchange="this.nextSibling.value = this.value" /><asp:HiddenField ID="hiddenbugdetfeefixed" runat="server" Value='<%# Eval("budget_fees_fixed") %>' /> hourly <input type="text" value='<%# Eval("budget_fees_hourly") %>' onchange="this.nextSibling.value = this.value" /><asp:HiddenField ID="hiddenbugdetfeehourly" runat="server" Value='<%# Eval("budget_fees_hourly") %>' /><asp:HiddenField ID="hdnExpanded" runat="server" Value='<%# Eval("node_expanded") %>' /><asp:HiddenField ID="hdnStartDate" runat="server" Value='<%# Eval("start_date") %>' /><asp:HiddenField ID="hdnEndDate" runat="server" Value='<%# Eval("end_date") %>' /><asp:GridView ID="GrdProjectPhase2" runat="server" AutoGenerateColumns="false" ShowHeader="false" OnRowDataBound="ProjectPhaseGrdN_RowBound"><Columns><asp:TemplateField HeaderText="Phase"><ItemTemplate><asp:HiddenField ID="pid" runat="server" Value='<%# Eval("project_phase_id") %>' /><asp:Label ID="hdnParent" runat="server" Text='<%# Eval("parent_id") %>' Style="display:none" /><%# Eval("phase_name") %> <asp:CheckBox ID="chkhourlyfeeflag" runat="server" Checked='<%# Convert.ToString(Eval("flag_hourly_fee")) == "1" %>' /><asp:CheckBox ID="chkflaghourlycap" runat="server" Checked='<%# Convert.ToString(Eval("flag_hourly_cap")) == "1" %>' /><asp:CheckBox ID="chkflag_active" runat="server" Checked='<%# Convert.ToString(Eval("flag_active")) == "1" %>' /> %<input type="text" value='<%# Eval("budget_percent") %>' onchange="this.nextSibling.value = this.value" /><asp:HiddenField ID="hiddenbugdetpercent" runat="server" Value='<%# Eval("budget_percent") %>' /> hours <input type="text" value='<%# Eval("budget_hours") %>' onchange="this.nextSibling.value = this.value" /><asp:HiddenField ID="hiddenbugdethours" runat="server" Value='<%# Eval("budget_hours") %>' /> rate <input type="text" value='<%# Eval("budget_rate") %>' onchange="this.nextSibling.value = this.value" /><asp:HiddenField ID="hiddenbugdetrate" runat="server" Value='<%# Eval("budget_rate") %>' /> fixed <input type="text" value='<%# Eval("budget_fees_fixed") %>' onchange="this.nextSibling.value = this.value" /><asp:HiddenField ID="hiddenbugdetfeefixed" runat="server" Value='<%# Eval("budget_fees_fixed") %>' /> hourly <input type="text" value='<%# Eval("budget_fees_hourly") %>' onchange="this.nextSibling.value = this.value" /><asp:HiddenField ID="hiddenbugdetfeehourly" runat="server" Value='<%# Eval("budget_fees_hourly") %>' /><asp:HiddenField ID="hdnExpanded" runat="server" Value='<%# Eval("node_expanded") %>' /><asp:HiddenField ID="hdnStartDate" runat="server" Value='<%# Eval("start_date") %>' /><asp:HiddenField ID="hdnEndDate" runat="server" Value='<%# Eval("end_date") %>' /><asp:GridView ID="GrdProjectPhase3" runat="server" AutoGenerateColumns="false" ShowHeader="false" OnRowDataBound="ProjectPhaseGrdN_RowBound"><Columns><asp:TemplateField HeaderText="Phase"><ItemTemplate><asp:HiddenField ID="pid" runat="server" Value='<%# Eval("project_phase_id") %>' /><asp:Label ID="hdnParent" runat="server" Text='<%# Eval("parent_id") %>' Style="display:none" /><%# Eval("phase_name") %> <asp:CheckBox ID="chkhourlyfeeflag" runat="server" Checked='<%# Convert.ToString(Eval("flag_hourly_fee")) == "1" %>' /><asp:CheckBox ID="chkflaghourlycap" runat="server" Checked='<%# Convert.ToString(Eval("flag_hourly_cap")) == "1" %>' /><asp:CheckBox ID="chkflag_active" runat="server" Checked='<%# Convert.ToString(Eval("flag_active")) == "1" %>' /> %<input type="text" value='<%# Eval("budget_percent") %>' onchange="this.nextSibling.value = this.value" /><asp:HiddenField ID="hiddenbugdetpercent" runat="server" Value='<%# Eval("budget_percent") %>' /> hours <input type="text" value='<%# Eval("budget_hours") %>' onchange="this.nextSibling.value = this.value" /><asp:HiddenField ID="hiddenbugdethours" runat="server" Value='<%# Eval("budget_hours") %>' /> rate <input type="text" value='<%# Eval("budget_rate") %>' onchange="this.nextSibling.value = this.value" /><asp:HiddenField ID="hiddenbugdetrate" runat="server" Value='<%# Eval("budget_rate") %>' /> fixed <input type="text" value='<%# Eval("budget_fees_fixed") %>' onchange="this.nextSibling.value = this.value" /><asp:HiddenField ID="hiddenbugdetfeefixed" runat="server" Value='<%# Eval("budget_fees_fixed") %>' /> hourly <input type="text" value='<%# Eval("budget_fees_hourly") %>' onchange="this.nextSibling.value = this.value" /><asp:HiddenField ID="hiddenbugdetfeehourly" runat="server" Value='<%# Eval("budget_fees_hourly") %>' /><asp:HiddenField ID="hdnExpanded" runat="server" Value='<%# Eval("node_expanded") %>' /><asp:HiddenField ID="hdnStartDate" runat="server" Value='<%# Eval("start_date") %>' /><asp:HiddenField ID="hdnEndDate" runat="server" Value='<%# Eval("end_date") %>' /></ItemTemplate></asp:TemplateField></Columns></asp:GridView></ItemTemplate></asp:TemplateField></Columns></asp:GridView></ItemTemplate></asp:TemplateField></Columns></asp:GridView></ItemTemplate></asp:TemplateField></Columns></asp:GridView>
  <asp:HiddenField ID="hdnInvMethod" runat="server" />
  <asp:Label ID="Label2" runat="server" />
  <asp:TextBox ID="txttoalpercent" runat="server" />
  <asp:TextBox ID="txttotalhours" runat="server" />
  <asp:TextBox ID="txttotalhorrate" runat="server" />
  <asp:TextBox ID="txtfixedfeetotal" runat="server" />
  <asp:HiddenField ID="hiddenusertotalbugdetfee" runat="server" />
  <asp:TextBox ID="txthourlyfeetotal" runat="server" />
  <asp:TextBox ID="txtbudgettoalfee" runat="server" />
  <asp:Label ID="Label3" runat="server" />
  <asp:Label ID="dollarActhrs" runat="server" />
  <asp:GridView ID="GrdjobCodes" runat="server" AutoGenerateColumns="true" />
  <asp:Label ID="Label4" runat="server" />
  <asp:TextBox ID="txttotaljobcodehour" runat="server" />
  <asp:TextBox ID="txttotalavgjobcodrate" runat="server" />
  <asp:TextBox ID="txttotaljobcodefee" runat="server" />
  <asp:TextBox ID="txtStartDate" runat="server" />
  <asp:TextBox ID="txtEndDate" runat="server" />
  <asp:Label ID="Label39" runat="server" />
  <asp:Label ID="Label40" runat="server" />
  <asp:Label ID="Label38" runat="server" />
  <asp:TextBox ID="cutofstartdateTxt" runat="server" />
  <asp:TextBox ID="cutofenddateTxt" runat="server" />
  <asp:Label ID="Label41" runat="server" />
  <asp:TextBox ID="invoicedateTxt" runat="server" />
  <asp:Label ID="Label8" runat="server" />
  <asp:TextBox ID="txtInvNum" runat="server" />
  <asp:Button ID="invoicecancelBtn" runat="server" Text="invoicecancelBtn" />
  <asp:Button ID="btnContinue" runat="server" Text="btnContinue" />
  <asp:HiddenField ID="hdnClientId" runat="server" />
  <asp:HiddenField ID="hdnProjectId" runat="server" />
  <asp:HiddenField ID="hdnCanCreateInv" runat="server" />
  <asp:HiddenField ID="hdninvoicedate" runat="server" />
  <asp:HiddenField ID="hdnDeletePhase" runat="server" />
  <asp:HiddenField ID="hdnDeleteJobCode" runat="server" />
  <asp:HiddenField ID="hdnHelper" runat="server" />
  <asp:HiddenField ID="hdnPermitted" runat="server" />
  <asp:HiddenField ID="hdnChkPreview" runat="server" />
  <asp:HiddenField ID="hdnInvNo" runat="server" />
  <asp:HiddenField ID="hdnCustInvNo" runat="server" />
  <asp:HiddenField ID="hdncutofstartdate" runat="server" />
  <asp:HiddenField ID="hdncutofenddate" runat="server" />
  <asp:Panel ID="crInfocontainer" runat="server" />
  <asp:HiddenField ID="CrDecimalSeperator" runat="server" />
  <asp:HiddenField ID="CrGroupSeperator" runat="server" />
  <asp:HiddenField ID="crTestValue" runat="server" />
  <asp:HiddenField ID="CrSymbol" runat="server" />
  <asp:HiddenField ID="AODateFormat" runat="server" />
  <asp:HiddenField ID="hdnBufferState" runat="server" />
  <asp:HiddenField ID="hdnFixedFeeToo" runat="server" />
  <asp:Panel ID="sysInfocontainer" runat="server" />
  <asp:HiddenField ID="sysDecimalSeperator" runat="server" />
  <asp:HiddenField ID="sysGroupSeperator" runat="server" />
  <asp:HiddenField ID="sysTestValue" runat="server" />
  <asp:HiddenField ID="sysSymbol" runat="server" />
  <asp:HiddenField ID="hdnviewslipvalue" runat="server" />
  <asp:HiddenField ID="NumDecimalSeperator" runat="server" />
  <asp:HiddenField ID="NumGroupSeperator" runat="server" />
</form>
<script type="text/javascript">
  // The invoice's number, offered in the box: a number typed over it is the invoice's own (custom) number.
  if (document.getElementById('btnContinue')) document.getElementById('btnContinue').addEventListener('click', function () {
    var box = document.getElementById('txtInvNum'), custom = box.value != box.defaultValue;
    document.getElementById('hdnInvNo').value = custom ? box.defaultValue : '';
    document.getElementById('hdnCustInvNo').value = custom ? box.value : '';
  });
</script>
</body>
</html>
