<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.UsersReports" %>
<%@ Register TagPrefix="ao" Namespace="ArchiOffice" Assembly="ArchiOffice" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>UsersReports</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script><style>.hide { display: none; }</style><script type="text/javascript">
  // The new user's entries as the code reads them: name^initials^login^password.
  function fpSetNewUser() {
    var v = function (id) { return document.getElementById(id).value; };
    document.getElementById('hdnUserDetails').value = [v('txtUserName'), v('txtInital'), v('txtLoginName'), v('txtPassword')].join('^');
  }
</script>
<script type="text/javascript">
  // A click on a user's row selects it: the row's user id and its place go back as SELECTROW.
  function fp_SelRow(i) {
    var rows = document.getElementById('gridUser').rows;
    document.getElementById('hdnSelRowId').value = rows[i + 1].cells[0].innerHTML + '^^' + (i + 1);
    __doPostBack('SELECTROW', '');
    return false;
  }
</script>
</head>
<body>
<form id="form1" runat="server">
  <div id="divMessage"></div>
  <asp:ScriptManager ID="ScriptManagerStartup" runat="server" />
  <asp:Label ID="Label1" runat="server" />
  <a id="btnAddOnlineUser" runat="server">btnAddOnlineUser</a>
  <asp:ImageButton ID="btnGoToContact" runat="server" AlternateText="btnGoToContact" />
  <asp:Image ID="btnNew" runat="server" />
  <ao:MonoDataGrid ID="gridUser" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundColumn DataField="user_id"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
      <asp:BoundColumn DataField="security_group_id"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
      <asp:TemplateColumn HeaderText="Workgroup"><ItemTemplate><asp:DropDownList ID="ddGroup" runat="server" /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="L"><ItemTemplate><asp:CheckBox ID="chkLicensed" runat="server" Checked='<%# Eval("is_licensed").ToString() == "1" || Eval("is_licensed").ToString() == "True" %>' /><asp:HiddenField ID="hdnRowChanged" runat="server" /></ItemTemplate></asp:TemplateColumn>
      <asp:BoundColumn DataField="clc_user_name" HeaderText="User" SortExpression="clc_user_name" />
      <asp:BoundColumn DataField="status" HeaderText="Status" SortExpression="status" />
      <asp:TemplateColumn><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:TemplateColumn>
      <asp:ButtonColumn CommandName="Select" Text="Select" />
      <asp:ButtonColumn CommandName="Delete" Text="Delete" />
      <asp:BoundColumn DataField="contact_id"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
      <asp:BoundColumn DataField="clc_user_name"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
      <asp:TemplateColumn><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:TemplateColumn>
      <asp:TemplateColumn><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:TemplateColumn>
    </Columns>
  </ao:MonoDataGrid>
  <asp:CheckBox ID="chkFilter" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label10" runat="server" />
  <asp:TextBox ID="txtStart" runat="server" />
  <asp:TextBox ID="txtContains" runat="server" />
  <asp:DropDownList ID="ddFGroup" runat="server" />
  <asp:Label ID="Label11" runat="server" />
  <asp:CheckBox ID="chkActive" runat="server" />
  <asp:CheckBox ID="chkOnLeave" runat="server" />
  <asp:CheckBox ID="chkTerminated" runat="server" />
  <asp:DropDownList ID="ddOrAnd" runat="server"><asp:ListItem Value="OR">Or</asp:ListItem><asp:ListItem Value="AND">And</asp:ListItem></asp:DropDownList>
  <asp:Label ID="Label12" runat="server" />
  <asp:Label ID="Label13" runat="server" />
  <asp:Label ID="Label14" runat="server" />
  <asp:Label ID="lblReports" runat="server" />
  <asp:DropDownList ID="ddType" runat="server" AutoPostBack="true" />
  <asp:ImageButton ID="cmdSave" runat="server" AlternateText="cmdSave" />
  <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
  <ao:MonoDataGrid ID="gridReport" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundColumn DataField="users_security_report_id"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
      <asp:TemplateColumn HeaderText="Allowed"><ItemTemplate><asp:CheckBox ID="chkAllowed" runat="server" Checked='<%# Eval("is_allowed").ToString() == "1" || Eval("is_allowed").ToString() == "True" %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:BoundColumn DataField="name" HeaderText="Name" />
      <asp:BoundColumn DataField="is_custom"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
      <asp:BoundColumn DataField="is_allowed"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
      <asp:BoundColumn DataField="group_is_allowed"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
    </Columns>
  </ao:MonoDataGrid>
  <asp:Label ID="lblMsg" runat="server" />
  <asp:Panel ID="pnlAddUser" runat="server" />
  <asp:Label ID="Label3" runat="server" />
  <asp:TextBox ID="txtUserName" runat="server" />
  <asp:Label ID="Label4" runat="server" />
  <asp:TextBox ID="txtInital" runat="server" />
  <asp:Label ID="Label6" runat="server" />
  <asp:TextBox ID="txtLoginName" runat="server" />
  <asp:Label ID="Label5" runat="server" />
  <asp:TextBox ID="txtPassword" runat="server" />
  <asp:Button ID="btnCancel" runat="server" Text="btnCancel" />
  <asp:Button ID="btnDone" runat="server" Text="Done" OnClientClick="fpSetNewUser();" />
  <div id="divEmail" runat="server"></div>
  <asp:TextBox ID="txtFirstName" runat="server" />
  <asp:TextBox ID="txtLastName" runat="server" />
  <asp:TextBox ID="txtEmail" runat="server" />
  <asp:RegularExpressionValidator ID="rexpvEmail" runat="server" ControlToValidate="txtEmail" ValidationExpression="\w+([-+.']\w+)*@\w+([-.]\w+)*\.\w+([-.]\w+)*" ValidationGroup="email" />
  <asp:DropDownList ID="ddUserType" runat="server" />
  <asp:Button ID="btnEmailCancel" runat="server" Text="btnEmailCancel" />
  <asp:Button ID="btnEmailSave" runat="server" Text="btnEmailSave" OnClientClick="return fpSetOnlineUser();" />
  <asp:HiddenField ID="hdnSecChk" runat="server" />
  <asp:HiddenField ID="hdnUserDetails" runat="server" />
  <asp:HiddenField ID="hdnSelRowId" runat="server" />
  <asp:HiddenField ID="hdngridUserUpdated" runat="server" Value="False" />
  <asp:HiddenField ID="hdnBufferState" runat="server" />
  <asp:HiddenField ID="hdnIsLinked" runat="server" />
  <asp:HiddenField ID="hdnUserDetailsOnline" runat="server" />
</form>
</body>
</html>
