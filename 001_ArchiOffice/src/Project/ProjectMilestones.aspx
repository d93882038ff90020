<%@ Page Language="C#" AutoEventWireup="false" Inherits="ElriTec.ProjectMilestones" %>
<%@ Register TagPrefix="ao" Namespace="ArchiOffice" Assembly="ArchiOffice" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>ProjectMilestones</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script><style>.hide { display: none; }</style>
<script type="text/javascript">
  // Move a milestone: the first row's Move picks it (order^id), the second row's Move swaps the two.
  function fpPickMove(link) {
    var row = link.closest('tr');
    if (document.getElementById('hdnSortOrderFirst').value != '') return true;
    document.getElementById('hdnSortOrderFirst').value = row.cells[1].textContent.trim() + '^' + row.cells[0].textContent.trim();
    alert('Now click Move on the milestone to swap with.');
    return false;
  }
</script>
</head>
<body>
<form id="form1" runat="server">
  <div id="divMessage"></div>
  <asp:ScriptManager ID="ScriptManager1" runat="server" />
  <asp:Label ID="Label1" runat="server" />
  <asp:Panel ID="Panel1" runat="server" />
  <asp:LinkButton ID="btnDefaults" runat="server" Text="btnDefaults" />
  <asp:ImageButton ID="btnNew" runat="server" AlternateText="btnNew" />
  <asp:Panel ID="Panel4" runat="server" />
  <ao:MonoDataGrid ID="gridMilestones" runat="server" AutoGenerateColumns="false" AllowSorting="true">
    <Columns>
      <asp:BoundColumn DataField="pref_milestone_id"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
      <asp:BoundColumn DataField="sort_order" HeaderText="Order" SortExpression="sort_order" />
      <asp:TemplateColumn HeaderText="Milestone" SortExpression="description"><ItemTemplate><asp:TextBox ID="txtDescription" runat="server" Text='<%# Eval("description") %>' /><asp:HiddenField ID="hdnRowChanged" runat="server" /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Add to new projects"><ItemTemplate><asp:CheckBox ID="chkAddFlag" runat="server" Checked='<%# Convert.ToString(Eval("add_flag")) != "0" %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="cmd_delete" runat="server" CommandName="Delete" AlternateText="Delete" /> <asp:LinkButton ID="lnkMove" runat="server" CommandName="Moveupdown" Text="Move" OnClientClick="return fpPickMove(this);" /></ItemTemplate></asp:TemplateColumn>
    </Columns>
  </ao:MonoDataGrid>
  <asp:ImageButton ID="btnAddRecord" runat="server" AlternateText="btnAddRecord" />
  <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
  <asp:HiddenField ID="hdnSortOrderFirst" runat="server" />
  <asp:HiddenField ID="hdnSortOrderSecond" runat="server" />
  <asp:HiddenField ID="hdnBufferState" runat="server" />
</form>
</body>
</html>
