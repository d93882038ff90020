<%@ Page Language="C#" AutoEventWireup="false" EnableEventValidation="false" Inherits="ArchiOffice.ProjectAddNewProject" %>
<%@ Register TagPrefix="ao" Namespace="ArchiOffice" Assembly="ArchiOffice" %>
<!DOCTYPE html>
<html>
<head id="pagetitle" runat="server"><title>ProjectAddNewProject</title>
<script type="text/javascript">
  // A project number or name typed: one already used (or with a restricted character) is reported at once.
  document.addEventListener('change', function (e) {
    if (e.target.id != 'txtprjNo' && e.target.id != 'txtprjName') return;
    var x = new XMLHttpRequest();
    x.open('POST', '../ProjectAjax.ashx?LaungFunction=CheckProjectDuplicate', true);
    x.setRequestHeader('Content-Type', 'application/x-www-form-urlencoded');
    x.onload = function () { if (x.responseText) alert(x.responseText.replace(/\\n/g, '\n')); };
    x.send((e.target.id == 'txtprjNo' ? 'pnum=' : 'pname=') + encodeURIComponent(e.target.value));
  });
</script></head>
<body>
<form id="form1" runat="server">
  <asp:ScriptManager ID="ScriptManager1" runat="server" />
  <asp:Panel ID="pnlmain" runat="server" />
  <asp:Panel ID="pnlproject" runat="server" />
  <asp:RadioButton ID="radBillable" runat="server" GroupName="ptype" Text="Billable" />
  <asp:RadioButton ID="radRFP" runat="server" GroupName="ptype" Text="RFP" />
  <asp:RadioButton ID="radInternal" runat="server" GroupName="ptype" Text="Internal" />
  <ao:MonoDataGrid ID="gridTemplates" runat="server" AutoGenerateColumns="false" AllowPaging="true" PageSize="10">
    <Columns>
      <asp:BoundColumn DataField="project_id" Visible="false" />
      <asp:ButtonColumn DataTextField="project_name" HeaderText="Template" CommandName="Select" />
    </Columns>
  </ao:MonoDataGrid>
  <asp:Button ID="btnCancelProject" runat="server" Text="btnCancelProject" />
  <asp:Button ID="btnContProject" runat="server" Text="btnContProject" />
  <asp:Panel ID="pnlclient" runat="server" />
  <asp:Panel ID="Panel6" runat="server" />
  <asp:TextBox ID="txtsearch" runat="server" AutoPostBack="true" />
  <asp:ImageButton ID="cmd_find" runat="server" AlternateText="cmd_find" />
  <asp:LinkButton ID="lnkfind" runat="server" Text="lnkfind" />
  <ao:MonoDataGrid ID="grid" runat="server" AutoGenerateColumns="false" PageSize="10">
    <Columns>
      <asp:BoundColumn DataField="contact_id" Visible="false" />
      <asp:ButtonColumn DataTextField="contact_name" HeaderText="Client" CommandName="Select" />
      <asp:BoundColumn DataField="company_name" HeaderText="Company" />
    </Columns>
  </ao:MonoDataGrid>
  <div id="divTemplateMsg" runat="server" style="display:none">The new project copies the template.</div>
  <asp:Panel ID="pnlprjName" runat="server" />
  <span id="spanprjname" runat="server">Project name</span>
  <asp:TextBox ID="txtprjName" runat="server" />
  <span id="spanprjno" runat="server">Project number</span>
  <asp:TextBox ID="txtprjNo" runat="server" />
  <asp:Button ID="btnCancelClient" runat="server" Text="btnCancelClient" />
  <asp:Button ID="btnback" runat="server" Text="btnback" />
  <asp:Button ID="btnContClient" runat="server" Text="btnContClient" />
  <asp:Button ID="btnDocOk" runat="server" Text="btnDocOk" />
  <input type="hidden" id="Hidden_Contact_Id" runat="server" />
  <asp:HiddenField ID="hdnshowpnl" runat="server" />
  <asp:HiddenField ID="hdnshowpnl2" runat="server" />
  <asp:HiddenField ID="hdnmatchpid" runat="server" />
  <asp:HiddenField ID="hdnPid" runat="server" />
  <asp:HiddenField ID="hdnPnum" runat="server" />
  <asp:HiddenField ID="hdnPname" runat="server" />
  <asp:HiddenField ID="hdnDocErr" runat="server" />
  <asp:HiddenField ID="hdnProjectProcess" runat="server" />
  <script type="text/javascript">
    // A project saved whose document folder could not be made (hdnDocErr) says so once.
    var docErr = document.getElementById('hdnDocErr');
    if (docErr.value == 'true') {
      docErr.value = '';
      alert('The project was saved, but its document folder could not be made. Set the document paths under Preferences > Documents > Paths.');
    }
  </script>
</form>
</body>
</html>
