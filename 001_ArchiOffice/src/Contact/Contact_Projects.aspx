<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.contact_projects" %>
<!DOCTYPE html>
<html>
<head runat="server" id="Head1"><title>contact_projects</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script>
<style>.hide { display: none; }</style>
<script type="text/javascript">
  // Takes the contact off the project of the row.
  function fp_Delete(img) { var pid = img.parentNode.querySelector("input[type=hidden]").value; if (confirm("Remove this contact from the project?")) __doPostBack("delete", pid); }
</script>
</head>
<body>
<form id="form1" runat="server">
  <%-- The code registers scripts through ScriptManager, which under Mono needs one on the page. --%>
  <asp:ScriptManager ID="ScriptManagerStartup" runat="server" />
  <asp:Label ID="lbl_category" runat="server" />
  <asp:DropDownList ID="DDcategory" runat="server" AutoPostBack="true" />
  <asp:Label ID="lbl_projstatus" runat="server" />
  <asp:DropDownList ID="DDproj_status" runat="server" AutoPostBack="true" />
  <asp:Label ID="lbl_proj" runat="server" />
  <asp:DropDownList ID="ddprjno" runat="server" AutoPostBack="true" />
  <asp:DropDownList ID="ddprjname" runat="server" AutoPostBack="true" />
  <asp:LinkButton ID="lnknew" runat="server" Text="lnknew" />
  <asp:LinkButton ID="cmd_addProject" runat="server" Text="cmd_addProject" />
  <asp:LinkButton ID="lnkcmd_mylist" runat="server" Text="lnkcmd_mylist" />
  <asp:LinkButton ID="lnkfind" runat="server" Text="lnkfind" />
  <asp:DataGrid ID="gridproject" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowSorting="true">
    <Columns>
      <asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="cmdDelete" runat="server" AlternateText="Delete" OnClientClick="return false;" /><asp:HiddenField ID="hdnProjectId" runat="server" Value='<%# Eval("project_id") %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:BoundColumn DataField="project_id" ItemStyle-CssClass="hide" HeaderStyle-CssClass="hide" />
      <asp:BoundColumn DataField="project_number" HeaderText="Project #" SortExpression="project_number" />
      <asp:BoundColumn DataField="project_name" HeaderText="Project Name" SortExpression="project_name" />
      <asp:BoundColumn DataField="status" HeaderText="Status" SortExpression="status" />
      <asp:BoundColumn DataField="clc_category" HeaderText="Category" SortExpression="clc_category" />
      <asp:BoundColumn DataField="clc_project_type_name" HeaderText="Type" SortExpression="clc_project_type_name" />
      <asp:BoundColumn DataField="project_leader_id" HeaderText="Leader" />
      <asp:BoundColumn DataField="principle_id" HeaderText="Principal" />
    </Columns>
  </asp:DataGrid>
  <asp:HiddenField ID="hdnCanCreatePro" runat="server" />
</form>
</body>
</html>
