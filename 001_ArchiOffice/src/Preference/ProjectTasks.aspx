<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.ProjectTasks" %>
<%@ Register TagPrefix="ao" Namespace="ArchiOffice" Assembly="ArchiOffice" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>ProjectTasks</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script><style>.hide { display: none; }</style>
<script type="text/javascript">
  // Deleting a task type: one that slips use stays; once the delete is confirmed, the projects' tasks of that type go with it.
  function fpTaskTypeAjax(call) {
    var x = new XMLHttpRequest();
    x.open('GET', '../AOAjax.ashx?CustomCall=' + call + '&TaskTypeId=' + encodeURIComponent(document.getElementById('ddTaskType').value), false);
    x.send();
    return x.responseText;
  }
  document.addEventListener('click', function (e) {
    if (e.target.id == 'cmdDeleteTaskType' && fpTaskTypeAjax('TaskInUse') == 'True') {
      alert('Time slips use tasks of this type: it cannot be deleted.');
      e.preventDefault(); e.stopPropagation();
    }
  }, true);
  document.addEventListener('click', function (e) {
    if (e.target.id == 'cmdDeleteTaskType' && !e.defaultPrevented) fpTaskTypeAjax('DeleteTasksOfType');
  });
</script></head>
<body>
<form id="form1" runat="server">
  <div id="divMessage"></div>
  <asp:ScriptManager ID="ScriptManagerStartup" runat="server" />
  <asp:Label ID="Label1" runat="server" />
  <asp:TreeView ID="tvPhase" runat="server" />
  <asp:LinkButton ID="cmdAddRoot" runat="server" Text="cmdAddRoot" />
  <asp:LinkButton ID="cmdAddChild" runat="server" Text="cmdAddChild" />
  <asp:LinkButton ID="cmdDeleteTaskType" runat="server" Text="cmdDeleteTaskType" />
  <asp:TreeView ID="tvTask" runat="server" />
  <asp:DropDownList ID="ddTaskType" runat="server" AutoPostBack="true" />
  <asp:LinkButton ID="cmdLoadDefaults" runat="server" Text="cmdLoadDefaults" />
  <asp:Panel ID="pnlTaskSub" runat="server" />
  <asp:Label ID="Label2" runat="server" />
  <asp:Panel ID="pnlSub" runat="server" />
  <asp:TextBox ID="txtTask" runat="server" />
  <asp:Label ID="lblTask" runat="server" />
  <asp:Label ID="lblTaskDetails" runat="server" />
  <asp:TextBox ID="txtTaskDetails" runat="server" />
  <asp:Panel ID="pnlSubSub" runat="server" />
  <asp:Label ID="lblBillRate2" runat="server" />
  <asp:Label ID="lblHours" runat="server" />
  <asp:TextBox ID="txtHours" runat="server" />
  <ao:MonoDataGrid ID="gridUser" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundColumn DataField="pref_task_user_id"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
      <asp:BoundColumn DataField="user_id"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
      <asp:TemplateColumn HeaderText="Assigned"><ItemTemplate><asp:CheckBox ID="chkassigned_flag" runat="server" Checked='<%# Eval("assigned_flag").ToString() == "1" || Eval("assigned_flag").ToString() == "True" %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:BoundColumn DataField="clc_user_name" HeaderText="User" />
    </Columns>
  </ao:MonoDataGrid>
  <asp:CheckBox ID="chkUse" runat="server" />
  <asp:ImageButton ID="cmdSaveAs" runat="server" AlternateText="cmdSaveAs" />
  <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
  <asp:ImageButton ID="cmdDeleteTask" runat="server" AlternateText="cmdDeleteTask" />
  <asp:LinkButton ID="lnkDeleteTask" runat="server" Text="lnkDeleteTask" />
  <asp:Panel ID="pnlAddTaskType" runat="server" />
  <asp:Label ID="Label3" runat="server" />
  <asp:TextBox ID="txtTaskTypeDesc" runat="server" />
  <asp:Button ID="btnOK" runat="server" Text="btnOK" />
  <asp:Button ID="btnCancel" runat="server" Text="btnCancel" />
  <asp:HiddenField ID="hdnBufferState" runat="server" />
</form>
</body>
</html>
