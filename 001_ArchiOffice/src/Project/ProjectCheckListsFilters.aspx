<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.ProjectCheckListsFilters" %>
<%@ Register TagPrefix="ao" Namespace="ArchiOffice" Assembly="ArchiOffice" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>ProjectCheckListsFilters</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script>
<script type="text/javascript">
  // A task clicked is the selected one: its id, its sort order and its parent task's id (none at the top).
  document.addEventListener('click', function (e) {
    var cell = e.target.closest('#gridCheckListBottom td');
    if (!cell || !cell.querySelector('input[id*=hdntaskid]')) return;
    var id = cell.querySelector('input[id*=hdntaskid]'), parent = cell.parentNode.closest('td');
    document.getElementById('hdnSelectedTaskId').value = id.value;
    document.getElementById('hdnSortOrder').value = cell.querySelector('input[id*=hdnsortorder]').value;
    document.getElementById('hdnParentId').value = parent && parent.querySelector('input[id*=hdntaskid]') ? parent.querySelector('input[id*=hdntaskid]').value : '';
  });
  // A new task (0) or a sub-task (1) of the selected task.
  function fp_ValidateNewTask(sub) {
    if (sub == '1' && document.getElementById('hdnSelectedTaskId').value == '') { alert('Select the task to add a sub-task to.'); return false; }
    if (document.getElementById('cmbType').value == '') { alert('Select the type of the new task.'); return false; }
    return true;
  }
  // The task window, once its task is saved or deleted, shows the list again (Tasks).
  function refreshPage(what) { __doPostBack(what, ''); }
</script></head>
<body>
<form id="form1" runat="server">
  <asp:ScriptManager ID="ScriptManager1" runat="server" />
  <asp:Label ID="lblPhase" runat="server" />
  <asp:DropDownList ID="cmbType" runat="server" AutoPostBack="true" />
  <asp:DropDownList ID="cmbResp" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label1" runat="server" />
  <asp:DropDownList ID="cmbStatus" runat="server" AutoPostBack="true" />
  <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
  <asp:LinkButton ID="lnkMain" runat="server" Text="lnkMain" />
  <asp:LinkButton ID="lnkSub" runat="server" Text="lnkSub" />
  <asp:LinkButton ID="lnkMoveUp" runat="server" Text="lnkMoveUp" />
  <asp:LinkButton ID="lnkMoveDown" runat="server" Text="lnkMoveDown" />
  <a id="taskLst" runat="server">taskLst</a>
  <asp:GridView ID="gridCheckListBottom" runat="server" AutoGenerateColumns="false" AllowSorting="true"><Columns><asp:TemplateField HeaderText="Task"><ItemTemplate><asp:HiddenField ID="hdntaskid" runat="server" Value='<%# Eval("project_task_id") %>' /><asp:HiddenField ID="hdnsortorder" runat="server" Value='<%# Eval("sort_order") %>' /><asp:HiddenField ID="hdnStatus" runat="server" Value='<%# Eval("status") %>' /><asp:HiddenField ID="hdnExpanded" runat="server" Value='<%# Eval("node_expanded") %>' /><asp:ImageButton ID="cmd_copyitem" runat="server" AlternateText="Open" /> <%# Eval("task") %> <asp:TextBox ID="txtStartDate" runat="server" Text='<%# Eval("budget_start_date") %>' /><asp:TextBox ID="txtBudHours" runat="server" Text='<%# Eval("budget_hours") %>' /><asp:Label ID="txtStatus" runat="server" Text='<%# Eval("status") %>' /><asp:ImageButton ID="cmd_delete" runat="server" CommandName="deleterow" CommandArgument='<%# Eval("project_task_id") %>' AlternateText="Delete" /><asp:GridView ID="gridCheckListBottom1" runat="server" AutoGenerateColumns="false" ShowHeader="false" OnRowCommand="gridCheckListBottom_RowCommand" OnRowDataBound="gridCheckListBottomN_RowBound"><Columns><asp:TemplateField HeaderText="Task"><ItemTemplate><asp:HiddenField ID="hdntaskid" runat="server" Value='<%# Eval("project_task_id") %>' /><asp:HiddenField ID="hdnsortorder" runat="server" Value='<%# Eval("sort_order") %>' /><asp:HiddenField ID="hdnStatus" runat="server" Value='<%# Eval("status") %>' /><asp:HiddenField ID="hdnExpanded" runat="server" Value='<%# Eval("node_expanded") %>' /><asp:ImageButton ID="cmd_copyitem" runat="server" AlternateText="Open" /> <%# Eval("task") %> <asp:TextBox ID="txtStartDate" runat="server" Text='<%# Eval("budget_start_date") %>' /><asp:TextBox ID="txtBudHours" runat="server" Text='<%# Eval("budget_hours") %>' /><asp:Label ID="txtStatus" runat="server" Text='<%# Eval("status") %>' /><asp:ImageButton ID="cmd_delete" runat="server" CommandName="deleterow" CommandArgument='<%# Eval("project_task_id") %>' AlternateText="Delete" /><asp:GridView ID="gridCheckListBottom2" runat="server" AutoGenerateColumns="false" ShowHeader="false" OnRowCommand="gridCheckListBottom_RowCommand" OnRowDataBound="gridCheckListBottomN_RowBound"><Columns><asp:TemplateField HeaderText="Task"><ItemTemplate><asp:HiddenField ID="hdntaskid" runat="server" Value='<%# Eval("project_task_id") %>' /><asp:HiddenField ID="hdnsortorder" runat="server" Value='<%# Eval("sort_order") %>' /><asp:HiddenField ID="hdnStatus" runat="server" Value='<%# Eval("status") %>' /><asp:HiddenField ID="hdnExpanded" runat="server" Value='<%# Eval("node_expanded") %>' /><asp:ImageButton ID="cmd_copyitem" runat="server" AlternateText="Open" /> <%# Eval("task") %> <asp:TextBox ID="txtStartDate" runat="server" Text='<%# Eval("budget_start_date") %>' /><asp:TextBox ID="txtBudHours" runat="server" Text='<%# Eval("budget_hours") %>' /><asp:Label ID="txtStatus" runat="server" Text='<%# Eval("status") %>' /><asp:ImageButton ID="cmd_delete" runat="server" CommandName="deleterow" CommandArgument='<%# Eval("project_task_id") %>' AlternateText="Delete" /><asp:GridView ID="gridCheckListBottom3" runat="server" AutoGenerateColumns="false" ShowHeader="false" OnRowCommand="gridCheckListBottom_RowCommand" OnRowDataBound="gridCheckListBottomN_RowBound"><Columns><asp:TemplateField HeaderText="Task"><ItemTemplate><asp:HiddenField ID="hdntaskid" runat="server" Value='<%# Eval("project_task_id") %>' /><asp:HiddenField ID="hdnsortorder" runat="server" Value='<%# Eval("sort_order") %>' /><asp:HiddenField ID="hdnStatus" runat="server" Value='<%# Eval("status") %>' /><asp:HiddenField ID="hdnExpanded" runat="server" Value='<%# Eval("node_expanded") %>' /><asp:ImageButton ID="cmd_copyitem" runat="server" AlternateText="Open" /> <%# Eval("task") %> <asp:TextBox ID="txtStartDate" runat="server" Text='<%# Eval("budget_start_date") %>' /><asp:TextBox ID="txtBudHours" runat="server" Text='<%# Eval("budget_hours") %>' /><asp:Label ID="txtStatus" runat="server" Text='<%# Eval("status") %>' /><asp:ImageButton ID="cmd_delete" runat="server" CommandName="deleterow" CommandArgument='<%# Eval("project_task_id") %>' AlternateText="Delete" /></ItemTemplate></asp:TemplateField></Columns></asp:GridView></ItemTemplate></asp:TemplateField></Columns></asp:GridView></ItemTemplate></asp:TemplateField></Columns></asp:GridView></ItemTemplate></asp:TemplateField></Columns></asp:GridView>
  <asp:Label ID="lblTotBudHrs" runat="server" />
  <asp:Label ID="lblTotActHrs" runat="server" />
  <asp:Label ID="lnkPhaseName" runat="server" />
  <asp:GridView ID="grdTaskType" runat="server" AutoGenerateColumns="true" />
  <asp:Button ID="btnDone" runat="server" Text="btnDone" />
  <asp:HiddenField ID="hdnSelectedTaskId" runat="server" />
  <asp:HiddenField ID="hdnParentId" runat="server" />
  <asp:HiddenField ID="hdnPhaseId" runat="server" />
  <asp:HiddenField ID="hdnSortOrder" runat="server" />
  <asp:HiddenField ID="hdnNewTaskID" runat="server" />
  <asp:HiddenField ID="hdnPhaseHasChild" runat="server" />
  <asp:HiddenField ID="hdnSubLimit" runat="server" />
  <asp:HiddenField ID="hdnUsedinTE" runat="server" />
  <asp:HiddenField ID="hdnBufferState" runat="server" />
  <asp:Panel ID="sysInfocontainer" runat="server" />
  <asp:HiddenField ID="sysDecimalSeperator" runat="server" />
  <asp:HiddenField ID="sysGroupSeperator" runat="server" />
  <asp:HiddenField ID="sysTestValue" runat="server" />
  <asp:HiddenField ID="sysSymbol" runat="server" />
</form>
</body>
</html>
