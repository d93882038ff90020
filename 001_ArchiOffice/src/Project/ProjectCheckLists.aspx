<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.ProjectCheckLists" %>
<%@ Register TagPrefix="ao" Namespace="ArchiOffice" Assembly="ArchiOffice" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>ProjectCheckLists</title>
<script type="text/javascript">
  // Opened for a phase (PhaseId): that phase's tasks are shown in the task frame.
  function fp_GridFirstLoad() {
    var link = document.querySelector('#gridCheckListTop a[href*="pid=' + document.getElementById('hdnSelectedPhaseId').value + '"]');
    if (link) document.getElementById('frameTasks').src = link.href;
  }
  // A phase picked in the grid is the one Load tasks loads into.
  document.addEventListener('click', function (e) {
    var link = e.target.closest('#gridCheckListTop a[target=frameTasks]');
    if (link) document.getElementById('hdnSelectedPhaseId').value = new URLSearchParams(link.search).get('pid');
  });
</script></head>
<body>
<form id="form1" runat="server">
  <asp:ScriptManager ID="ScriptManager1" runat="server" />
  <asp:CheckBox ID="chkUseTFT" runat="server" />
  <asp:CheckBox ID="chkUseCompProg" runat="server" AutoPostBack="true" />
  <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
  <asp:LinkButton ID="lnkRefresh" runat="server" Text="lnkRefresh" />
  <asp:LinkButton ID="lnkLoad" runat="server" Text="lnkLoad" />
  <asp:GridView ID="gridCheckListTop" runat="server" AutoGenerateColumns="false" AllowSorting="true"><Columns><asp:TemplateField HeaderText="Phase"><ItemTemplate><a href='ProjectCheckListsFilters.aspx?pid=<%# Eval("project_phase_id") %>&amp;phase_name=<%# HttpUtility.UrlEncode(Convert.ToString(Eval("phase_name"))) %>' target="frameTasks"><%# Eval("phase_name") %></a><asp:GridView ID="gridCheckListTop1" runat="server" AutoGenerateColumns="false" ShowHeader="false" OnRowDataBound="gridCheckListTopN_RowBound"><Columns><asp:TemplateField HeaderText="Phase"><ItemTemplate><a href='ProjectCheckListsFilters.aspx?pid=<%# Eval("project_phase_id") %>&amp;phase_name=<%# HttpUtility.UrlEncode(Convert.ToString(Eval("phase_name"))) %>' target="frameTasks"><%# Eval("phase_name") %></a><asp:GridView ID="gridCheckListTop2" runat="server" AutoGenerateColumns="false" ShowHeader="false" OnRowDataBound="gridCheckListTopN_RowBound"><Columns><asp:TemplateField HeaderText="Phase"><ItemTemplate><a href='ProjectCheckListsFilters.aspx?pid=<%# Eval("project_phase_id") %>&amp;phase_name=<%# HttpUtility.UrlEncode(Convert.ToString(Eval("phase_name"))) %>' target="frameTasks"><%# Eval("phase_name") %></a><asp:GridView ID="gridCheckListTop3" runat="server" AutoGenerateColumns="false" ShowHeader="false" OnRowDataBound="gridCheckListTopN_RowBound"><Columns><asp:TemplateField HeaderText="Phase"><ItemTemplate><a href='ProjectCheckListsFilters.aspx?pid=<%# Eval("project_phase_id") %>&amp;phase_name=<%# HttpUtility.UrlEncode(Convert.ToString(Eval("phase_name"))) %>' target="frameTasks"><%# Eval("phase_name") %></a></ItemTemplate></asp:TemplateField></Columns></asp:GridView></ItemTemplate></asp:TemplateField></Columns></asp:GridView></ItemTemplate></asp:TemplateField></Columns></asp:GridView></ItemTemplate></asp:TemplateField></Columns></asp:GridView>
  <iframe id="frameTasks" name="frameTasks"></iframe>
  <asp:Label ID="lblTotBudHrs" runat="server" />
  <asp:Label ID="lblTotTaskBudHrs" runat="server" />
  <asp:Label ID="lblTotActHrs" runat="server" />
  <asp:HiddenField ID="hdnBufferState" runat="server" />
  <asp:Panel ID="pnlCheckListsBottom" runat="server" />
  <asp:HiddenField ID="hdnSelectedPhaseId" runat="server" />
  <asp:HiddenField ID="hndParentId" runat="server" />
  <asp:Panel ID="sysInfocontainer" runat="server" />
  <asp:HiddenField ID="sysDecimalSeperator" runat="server" />
  <asp:HiddenField ID="sysGroupSeperator" runat="server" />
  <asp:HiddenField ID="sysTestValue" runat="server" />
  <asp:HiddenField ID="sysSymbol" runat="server" />
</form>
</body>
</html>
