<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.UsersDetails" %>
<%@ Register TagPrefix="ao" Namespace="ArchiOffice" Assembly="ArchiOffice" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>UsersDetails</title>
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
<script type="text/javascript">
  // Assign project: a project's id ("Project"), or a project type's name for all projects of that type.
  function fpSetAssignProject() {
    var byProject = document.getElementById('radProject').checked, types = document.getElementById('ddListProjectTypes');
    document.getElementById('hdnType').value = byProject ? 'Project' : 'ProjectType';
    document.getElementById('hdnProjectSelected').value = byProject ? document.getElementById('ddListProject').value : types.options[types.selectedIndex].text;
  }
  // The address shown again by a partial postback: its title box offers the project roles again (UserDetails_Role).
  function ReassignAjaxList() {
    var box = document.getElementById('txt_title'), list = document.getElementById('txt_title_roles');
    if (!list) { list = document.createElement('datalist'); list.id = 'txt_title_roles'; document.body.appendChild(list); }
    box.setAttribute('list', list.id);
    box.setAttribute('autocomplete', 'off');
    box.oninput = function () {
      var x = new XMLHttpRequest();
      x.open('GET', '../AOAjax.ashx?SnName=UserDetails_Role&ids=' + encodeURIComponent(box.value), true);
      x.onload = function () {
        list.innerHTML = '';
        var rows = x.responseText ? JSON.parse(x.responseText) : [];
        for (var i = 0; i < rows.length; i++) { var o = document.createElement('option'); o.value = String(rows[i].ID).split('|.')[0].trim(); list.appendChild(o); }
      };
      x.send();
    };
  }
  // The users grid is drawn again by a partial postback: its rows light up under the mouse again.
  function RebindOnHover() {
    var rows = document.getElementById('gridUser').rows;
    for (var i = 1; i < rows.length; i++) {
      rows[i].onmouseover = function () { this.style.backgroundColor = '#e8eef7'; };
      rows[i].onmouseout = function () { this.style.backgroundColor = ''; };
    }
  }
  window.addEventListener('load', function () {
    RebindOnHover();
    if (document.getElementById('hdnSecChk').value == 'True') alert('No workgroup is set as the default. Make one the default in Workgroups Security: new users are given the default workgroup.');
  });
</script>
</head>
<body>
<form id="form1" runat="server">
  <div id="divMessage"></div>
  <asp:Label ID="Label1" runat="server" />
  <a id="btnAddOnlineUser" runat="server">btnAddOnlineUser</a>
  <asp:ImageButton ID="btnGoToContact" runat="server" AlternateText="btnGoToContact" />
  <asp:Image ID="btnNew" runat="server" AlternateText="New user" style="cursor:pointer" onclick="document.getElementById('pnlAddUser').style.display='';" />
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
  <div id="divFilterUsers" runat="server"></div>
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
  <asp:Label ID="lblPrivileges" runat="server" />
  <asp:ScriptManager ID="ScriptManager1" runat="server" />
  <asp:Label ID="lblUserName" runat="server" />
  <asp:LinkButton ID="lnkAssignContact" runat="server" Text="lnkAssignContact" />
  <asp:LinkButton ID="lnkGotoContact" runat="server" Text="lnkGotoContact" />
  <asp:LinkButton ID="cmdSave" runat="server" Text="cmdSave" />
  <asp:UpdatePanel ID="UpdatePanelUserDetails" runat="server"><ContentTemplate></ContentTemplate></asp:UpdatePanel>
  <asp:DropDownList ID="ddType" runat="server" AutoPostBack="true" />
  <asp:Label ID="lblNameSecondary" runat="server" />
  <asp:TextBox ID="txt_salutation" runat="server" />
  <asp:TextBox ID="txt_firstname" runat="server" />
  <asp:TextBox ID="txt_lastname" runat="server" />
  <asp:TextBox ID="txt_middleintial" runat="server" />
  <asp:Label ID="lblTitle" runat="server" />
  <asp:TextBox ID="txt_title" runat="server" />
  <asp:Label ID="lblAddress1" runat="server" />
  <asp:TextBox ID="txt_address1" runat="server" />
  <asp:Label ID="lblAddress2" runat="server" />
  <asp:TextBox ID="txt_address2" runat="server" />
  <asp:Label ID="lblCity" runat="server" />
  <asp:TextBox ID="txt_city" runat="server" />
  <asp:Label ID="lblState" runat="server" />
  <asp:TextBox ID="txt_state" runat="server" />
  <asp:Label ID="lblZip" runat="server" />
  <asp:TextBox ID="txt_zip" runat="server" />
  <asp:Label ID="lblCountry" runat="server" />
  <asp:TextBox ID="txt_country" runat="server" />
  <asp:CheckBox ID="chkPrincipal" runat="server" />
  <div id="divCommunication" runat="server"></div>
  <asp:GridView ID="gridContactCommunication" runat="server" AutoGenerateColumns="false" ShowFooter="true">
    <Columns>
      <asp:BoundField DataField="communication_type_id"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundField>
      <asp:BoundField DataField="communication_id"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundField>
      <asp:TemplateField><ItemTemplate><asp:ImageButton ID="cmd_CommType" runat="server" AlternateText="type" /></ItemTemplate></asp:TemplateField>
      <asp:TemplateField HeaderText="Type"><ItemTemplate><asp:DropDownList ID="ddCommunication" runat="server" AutoPostBack="true" OnSelectedIndexChanged="ddCommunication_SelectedIndexChanged" /></ItemTemplate><FooterTemplate><asp:DropDownList ID="ddCommunicationFooter" runat="server" AutoPostBack="true" OnSelectedIndexChanged="ddCommunicationFooter_SelectedIndexChanged" /></FooterTemplate></asp:TemplateField>
      <asp:TemplateField HeaderText="Description"><ItemTemplate><asp:TextBox ID="txtDescription" runat="server" Text='<%# Eval("description") %>' /></ItemTemplate><FooterTemplate><asp:TextBox ID="txtDescriptionTypeFooter" runat="server" /></FooterTemplate></asp:TemplateField>
      <asp:TemplateField HeaderText="Ext"><ItemTemplate><asp:TextBox ID="txtExtension" runat="server" Text='<%# Eval("extension") %>' /></ItemTemplate></asp:TemplateField>
      <asp:TemplateField><ItemTemplate><asp:LinkButton ID="lnkDeleteRow" runat="server" CommandName="deleterow" Text="Delete" /></ItemTemplate></asp:TemplateField>
      <asp:TemplateField><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:TemplateField>
      <asp:BoundField DataField="item_image"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundField>
      <asp:BoundField DataField="system_type_id"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundField>
    </Columns>
  </asp:GridView>
  <asp:ImageButton ID="btnAddRecord" runat="server" AlternateText="btnAddRecord" />
  <asp:Label ID="lblCommunications" runat="server" />
  <asp:ImageButton ID="btnNewComm" runat="server" AlternateText="btnNewComm" />
  <asp:Label ID="Label2" runat="server" />
  <asp:Image ID="btnAssignProject" runat="server" AlternateText="Assign project" style="cursor:pointer" onclick="document.getElementById('pnlAssignProject').style.display='';" />
  <asp:UpdatePanel ID="UpdatePanelProjectGrid" runat="server"><ContentTemplate></ContentTemplate></asp:UpdatePanel>
  <div id="divProjectsUsers" runat="server"></div>
  <ao:MonoDataGrid ID="gridProject" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundColumn DataField="project_member_id"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
      <asp:BoundColumn DataField="project_number" HeaderText="Project #" />
      <asp:BoundColumn DataField="project_name" HeaderText="Project" />
      <asp:BoundColumn DataField="project_id"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
      <asp:TemplateColumn HeaderText="Active"><ItemTemplate><asp:CheckBox ID="chkActive" runat="server" Checked='<%# Eval("flag_active").ToString() == "1" || Eval("flag_active").ToString() == "True" %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:ButtonColumn CommandName="Delete" Text="Delete" />
    </Columns>
  </ao:MonoDataGrid>
  <div id="divUserAdd" runat="server"></div>
  <asp:Panel ID="pnlAddUser" runat="server" style="display:none">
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
  </asp:Panel>
  <div id="divEmail" runat="server"></div>
  <asp:TextBox ID="txtFirstName" runat="server" />
  <asp:TextBox ID="txtLastName" runat="server" />
  <asp:TextBox ID="txtEmail" runat="server" />
  <asp:RegularExpressionValidator ID="rexpvEmail" runat="server" ControlToValidate="txtEmail" ValidationExpression="\w+([-+.']\w+)*@\w+([-.]\w+)*\.\w+([-.]\w+)*" ValidationGroup="email" />
  <asp:DropDownList ID="ddUserType" runat="server" />
  <asp:Button ID="btnEmailCancel" runat="server" Text="btnEmailCancel" />
  <asp:Button ID="btnEmailSave" runat="server" Text="btnEmailSave" OnClientClick="return fpSetOnlineUser();" />
  <asp:Panel ID="pnlAssignProject" runat="server" style="display:none">
  <asp:Panel ID="Panel2" runat="server" />
  <asp:RadioButton ID="radProjectType" runat="server" />
  <asp:RadioButton ID="radProject" runat="server" />
  <asp:Label ID="lblCaption" runat="server" />
  <asp:Button ID="btnAPOK" runat="server" Text="Assign" OnClientClick="fpSetAssignProject();" />
  <asp:Button ID="btnAPCancel" runat="server" Text="btnAPCancel" />
  <asp:Panel ID="pnlListProject" runat="server" />
  <asp:DropDownList ID="ddListProject" runat="server" />
  <asp:Panel ID="pnlListProjectTypes" runat="server" />
  <asp:DropDownList ID="ddListProjectTypes" runat="server" />
  </asp:Panel>
  <asp:HiddenField ID="hdnSecChk" runat="server" />
  <asp:HiddenField ID="hdnUserDetails" runat="server" />
  <asp:HiddenField ID="hdnType" runat="server" />
  <asp:HiddenField ID="hdnProjectSelected" runat="server" />
  <asp:HiddenField ID="hdngridUserUpdated" runat="server" Value="False" />
  <asp:HiddenField ID="hdnBufferState" runat="server" />
  <asp:HiddenField ID="hdnUserID" runat="server" />
  <asp:HiddenField ID="phone_format" runat="server" />
  <asp:HiddenField ID="phone_format_flag" runat="server" />
  <asp:HiddenField ID="phone_ext" runat="server" />
  <asp:HiddenField ID="hdnSelRowId" runat="server" />
  <asp:HiddenField ID="hdnIsLinked" runat="server" />
  <asp:HiddenField ID="hdnUserDetailsOnline" runat="server" />
</form>
</body>
</html>
