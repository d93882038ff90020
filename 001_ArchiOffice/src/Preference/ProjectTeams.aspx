<%@ Page Language="C#" AutoEventWireup="false" EnableEventValidation="false" Inherits="ArchiOffice.ProjectTeams" %>
<%-- FillBillRate rebinds the member grid in Page_Load; Mono then validates the replaced row's changed fields, which ASP.NET skips. --%>
<%@ Register TagPrefix="ao" Namespace="ArchiOffice" Assembly="ArchiOffice" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>ProjectTeams</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script><style>.hide { display: none; }</style><script type="text/javascript">
  // The assign dialog's choice: a project type or one project, and which.
  function fpSetAssignTo() { var t = document.getElementById('radProjectType').checked; document.getElementById('hdnType').value = t ? 'Project Type' : 'Project'; document.getElementById('hdnprojectLst').value = document.getElementById(t ? 'ddListProjectTypes' : 'ddListProject').value; }
</script>
</head>
<body>
<form id="form1" runat="server">
  <div id="divMessage"></div>
  <asp:ScriptManager ID="ScriptManagerStartup" runat="server" />
  <div id="pnlAll" runat="server"></div>
  <asp:Label ID="Label1" runat="server" />
  <asp:ImageButton ID="btnNew" runat="server" AlternateText="btnNew" />
  <div id="pnlTeamPanel" runat="server"></div>
  <ao:MonoDataGrid ID="gridTeams" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundColumn DataField="pref_project_team_id"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
      <asp:TemplateColumn HeaderText="Team"><ItemTemplate><asp:TextBox ID="txtname" runat="server" Text='<%# Eval("description") %>' /><asp:HiddenField ID="hdnRowChanged" runat="server" /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Active"><ItemTemplate><asp:CheckBox ID="chkis_active" runat="server" Checked='<%# Eval("is_active").ToString() == "1" || Eval("is_active").ToString() == "True" %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Add"><ItemTemplate><asp:CheckBox ID="chkAdd" runat="server" Checked='<%# Eval("add_to_project").ToString() == "1" || Eval("add_to_project").ToString() == "True" %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:ButtonColumn CommandName="Select" Text="Select" />
      <asp:ButtonColumn CommandName="Delete" Text="Delete" />
    </Columns>
  </ao:MonoDataGrid>
  <asp:Button ID="btnAssignProject" runat="server" Text="btnAssignProject" />
  <asp:ImageButton ID="btnAddRecordTeam" runat="server" AlternateText="btnAddRecordTeam" />
  <asp:Label ID="lblPrivileges" runat="server" />
  <div id="pnlMemberPanel" runat="server"></div>
  <ao:MonoDataGrid ID="gridMembers" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundColumn DataField="pref_project_team_member_id"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
      <asp:TemplateColumn HeaderText="Member"><ItemTemplate><asp:TextBox ID="txtMember" runat="server" Text='<%# Eval("clc_user_name") %>' /><asp:HiddenField ID="HiddenMember" runat="server" Value='<%# Eval("user_id") %>' /><asp:HiddenField ID="hdnRowChanged" runat="server" /></ItemTemplate><FooterTemplate><asp:TextBox ID="txtFooterMember" runat="server" /></FooterTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Role"><ItemTemplate><asp:TextBox ID="txtRole" runat="server" Text='<%# Eval("description") %>' /><asp:HiddenField ID="HiddenRole" runat="server" Value='<%# Eval("role_id") %>' /></ItemTemplate><FooterTemplate><asp:TextBox ID="txtFooterRole" runat="server" /></FooterTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Rate"><ItemTemplate><asp:TextBox ID="txtBillRate" runat="server" Text='<%# Eval("billing_rate") %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Approve"><ItemTemplate><asp:CheckBox ID="chkApprove" runat="server" Checked='<%# Eval("flag_approve_slips").ToString() == "1" || Eval("flag_approve_slips").ToString() == "True" %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Active"><ItemTemplate><asp:CheckBox ID="chkActive" runat="server" Checked='<%# Eval("flag_active").ToString() == "1" || Eval("flag_active").ToString() == "True" %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:ButtonColumn CommandName="Delete" Text="Delete" />
    </Columns>
  </ao:MonoDataGrid>
  <asp:Button ID="btnUpdateRates" runat="server" Text="btnUpdateRates" />
  <asp:Label ID="txtTeam" runat="server" />
  <asp:ImageButton ID="btnNew2" runat="server" AlternateText="btnNew2" />
  <asp:ImageButton ID="btnAddRecordMember" runat="server" AlternateText="btnAddRecordMember" />
  <asp:LinkButton ID="lnkbtnAdd" runat="server" Text="lnkbtnAdd" />
  <asp:LinkButton ID="lnkbtnAddALLActive" runat="server" Text="lnkbtnAddALLActive" />
  <asp:LinkButton ID="lnkbtnRemoveInactive" runat="server" Text="lnkbtnRemoveInactive" />
  <asp:LinkButton ID="lnkbtnRemoveTerminated" runat="server" Text="lnkbtnRemoveTerminated" />
  <asp:LinkButton ID="lnkbtnUpdateRates" runat="server" Text="lnkbtnUpdateRates" />
  <asp:Panel ID="pnlAssignProject" runat="server" />
  <asp:Label ID="lblTN" runat="server" />
  <asp:Panel ID="Panel2" runat="server" />
  <asp:RadioButton ID="radProjectType" runat="server" GroupName="assignTo" />
  <asp:RadioButton ID="radProject" runat="server" GroupName="assignTo" />
  <asp:Label ID="lblCaption" runat="server" />
  <asp:DropDownList ID="ddListProject" runat="server" />
  <asp:DropDownList ID="ddListProjectTypes" runat="server" />
  <asp:Button ID="btnAPOK" runat="server" Text="btnAPOK" OnClientClick="fpSetAssignTo();" />
  <asp:Button ID="btnAPCancel" runat="server" Text="btnAPCancel" />
  <asp:HiddenField ID="HiddenDialog" runat="server" />
  <asp:HiddenField ID="hdnprojectLst" runat="server" />
  <asp:HiddenField ID="hdnType" runat="server" />
  <asp:HiddenField ID="hdnBufferState" runat="server" />
  <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
</form>
</body>
</html>
