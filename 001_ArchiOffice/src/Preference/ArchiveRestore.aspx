<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.ArchiveRestore" %>
<%@ Register TagPrefix="ao" Namespace="ArchiOffice" Assembly="ArchiOffice" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Archive and Restore</title>
<style>.hide { display: none; }</style>
</head>
<body>
<form id="form1" runat="server">
  <asp:ScriptManager ID="ScriptManager1" runat="server" />
  <div id="Style" runat="server"></div>
  <asp:RadioButtonList ID="RdlArcRest" runat="server" AutoPostBack="true" RepeatDirection="Horizontal">
    <asp:ListItem Value="Archive" Selected="True">Archive</asp:ListItem>
    <asp:ListItem Value="Restore">Restore</asp:ListItem>
  </asp:RadioButtonList>
  <asp:RadioButton ID="rdProject" runat="server" GroupName="ArcBy" AutoPostBack="true" Text="Projects" />
  <asp:RadioButton ID="rdClient" runat="server" GroupName="ArcBy" AutoPostBack="true" Text="Clients" />
  <asp:CheckBox ID="chkOverWrite" runat="server" Text="Overwrite" />
  <asp:RadioButtonList ID="rdlBillType" runat="server" AutoPostBack="true" RepeatDirection="Horizontal">
    <asp:ListItem Value="All" Selected="True">All</asp:ListItem>
    <asp:ListItem Value="Billable">Billable</asp:ListItem>
    <asp:ListItem Value="Non-Billable">Non-Billable</asp:ListItem>
  </asp:RadioButtonList>
  <asp:DropDownList ID="ddStatus" runat="server" AutoPostBack="true" />
  <asp:DropDownList ID="ddProjectType" runat="server" AutoPostBack="true" />
  <asp:DropDownList ID="ddClient" runat="server" AutoPostBack="true" />
  <a id="lnkBegin" runat="server" href="#" onclick="if (confirm('Make sure no one else is logged in. Continue?')) __doPostBack('fp_BeginArchiveRestore', ''); return false;">Begin</a>
  <ao:MonoDataGrid ID="grdProjects" runat="server" AutoGenerateColumns="false" AllowSorting="true">
    <Columns>
      <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="chkSelectProject" runat="server" /></ItemTemplate></asp:TemplateColumn>
      <asp:BoundColumn DataField="project_id"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
      <asp:BoundColumn DataField="project_number" HeaderText="Project #" SortExpression="project_number" />
      <asp:BoundColumn DataField="project_name" HeaderText="Project Name" SortExpression="project_name" />
      <asp:BoundColumn DataField="status" HeaderText="Status" SortExpression="status" />
      <asp:BoundColumn DataField="clc_contact_name_display" HeaderText="Client" SortExpression="clc_contact_name_display" />
    </Columns>
  </ao:MonoDataGrid>
  <ao:MonoDataGrid ID="gridContacts" runat="server" AutoGenerateColumns="false" AllowSorting="true">
    <Columns>
      <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="chkSelectContact" runat="server" /></ItemTemplate></asp:TemplateColumn>
      <asp:BoundColumn DataField="contact_id"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
      <asp:BoundColumn DataField="clc_contact_name_display" HeaderText="Client" SortExpression="clc_contact_name_display" />
      <asp:BoundColumn DataField="company_name" HeaderText="Company" SortExpression="company_name" />
    </Columns>
  </ao:MonoDataGrid>
  <asp:HiddenField ID="hdnAOMode" runat="server" />
  <asp:HiddenField ID="hdnTokenID" runat="server" />
  <div id="divStatus"></div>
  <script>
    // Runs the archive (pType 1) or restore (2) of the picked projects or clients in the service,
    // showing its status while it runs, then refreshes the lists.
    function fpBeginArchiverestore(pType, pTypeBy, pIDs, pToken) {
      var api = '../AOArchiveRestoreAPI/AOARService.svc/';
      var poll = setInterval(function () {
        var s = new XMLHttpRequest();
        s.open('GET', api + 'GetStatus?sTokenID=' + pToken, true);
        s.onload = function () { document.getElementById('divStatus').innerHTML = JSON.parse(s.responseText).StatusMessage; };
        s.send();
      }, 2000);
      var x = new XMLHttpRequest();
      x.open('POST', api + 'Start?sTokenID=' + pToken, true);
      x.setRequestHeader('Content-Type', 'application/json');
      x.onloadend = function () { clearInterval(poll); __doPostBack('refresh', ''); };
      x.send(JSON.stringify([pType, pTypeBy, pIDs.split(','), '', document.getElementById('chkOverWrite').checked]));
    }
  </script>
</form>
</body>
</html>
