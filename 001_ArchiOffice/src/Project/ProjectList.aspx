<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.ProjectList" %>
<%@ Register TagPrefix="ao" Namespace="ArchiOffice" Assembly="ArchiOffice" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Projects</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script>
<style>.hide { display: none; }</style>
<script type="text/javascript">
  function AlertProjectNotDelete() { alert('This project has time slips, transactions or invoices and cannot be deleted.'); }
  // The item picked a project for is shown again, now under that project.
  function _openAssignedWindowsURL(url) { location.href = url.trim(); }
</script></head>
<body>
<form id="form1" runat="server">
  <asp:ScriptManager ID="ScriptManager1" runat="server" />
  <asp:TextBox ID="txtFinder" runat="server" />
  <asp:ImageButton ID="cmdFind" runat="server" AlternateText="Find" />
  <asp:CheckBox ID="chkActive" runat="server" />
  <asp:LinkButton ID="lnkMyList" runat="server" Text="My List" />
  <asp:LinkButton ID="lnkAllActive" runat="server" Text="All Active" />
  <asp:LinkButton ID="lnkAll" runat="server" Text="All" />
  <asp:LinkButton ID="lnkfind" runat="server" Text="Find" OnClientClick="window.location='../Search/ProjectSearch.aspx';return false;" />
  <asp:LinkButton ID="lnkRefind" runat="server" Text="Refind" OnClientClick="window.location='../Search/ProjectSearch.aspx?Refind=true';return false;" />
  <asp:LinkButton ID="lnkPrintProject" runat="server" Text="Print" />
  <a href="#" onclick="window.open('ProjectAddNewProject.aspx?p_name=Project','newproj','height=600,width=800');return false;">New Project</a>
  <ao:MonoDataGrid ID="gridProject" runat="server" AutoGenerateColumns="false" AllowPaging="true" PageSize="15" AllowSorting="true">
    <Columns>
      <asp:TemplateColumn HeaderText="Project #" SortExpression="project_number"><ItemTemplate><asp:Label ID="lblpnum" runat="server" Text='<%# Eval("project_number") %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Project Name" SortExpression="project_name"><ItemTemplate><asp:Label ID="lblpname" runat="server" Text='<%# Eval("project_name") %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:BoundColumn DataField="clc_contact_name" HeaderText="Client" SortExpression="clc_contact_name" />
      <asp:BoundColumn DataField="clc_project_type_name" HeaderText="Type" SortExpression="clc_project_type_name" />
      <asp:BoundColumn DataField="clc_project_leader_name" HeaderText="Leader" SortExpression="clc_project_leader_name" />
      <asp:BoundColumn DataField="project_type_display" HeaderText="Billing" SortExpression="project_type_display" />
      <asp:BoundColumn DataField="status" HeaderText="Status" SortExpression="status" />
      <asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="cmd_copyitem" runat="server" AlternateText="Open" /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn><ItemTemplate><asp:LinkButton ID="lnkAssign" runat="server" CommandName="cmdAssign" Text="Assign" /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="cmd_deleteProject" runat="server" CommandName="Delete" AlternateText="Delete" /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn Visible="false" />
      <asp:TemplateColumn><ItemStyle CssClass="hide" /><ItemTemplate><asp:Label ID="lblpid" runat="server" Text='<%# Eval("project_id") %>' /></ItemTemplate></asp:TemplateColumn>
    </Columns>
  </ao:MonoDataGrid>
  <asp:HiddenField ID="hdnPid" runat="server" />
  <asp:HiddenField ID="hdnPnum" runat="server" />
  <asp:HiddenField ID="hdnPname" runat="server" />
  <asp:HiddenField ID="hdnCanCreatePro" runat="server" />
</form>
</body>
</html>
