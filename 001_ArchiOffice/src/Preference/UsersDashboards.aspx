<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.UsersDashboards" %>
<%@ Register TagPrefix="ao" Namespace="ArchiOffice" Assembly="ArchiOffice" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>UsersDashboards</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script><style>.hide { display: none; }</style><script type="text/javascript">
  // The new user's entries as the code reads them: name^initials^login^password.
  function fpSetNewUser() {
    var v = function (id) { return document.getElementById(id).value; };
    document.getElementById('hdnUserDetails').value = [v('txtUserName'), v('txtInital'), v('txtLoginName'), v('txtPassword')].join('^');
  }
</script>
</head>
<body>
<form id="form1" runat="server">
  <div id="divMessage"></div>
  <asp:ScriptManager ID="ScriptManagerStartup" runat="server" />
  <asp:Label ID="Label1" runat="server" />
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
  <div id="divDashFilterUsers" runat="server">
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
  </div>
  <asp:Label ID="Label12" runat="server" />
  <asp:Label ID="Label13" runat="server" />
  <asp:Label ID="Label14" runat="server" />
  <asp:Label ID="lblHomePage" runat="server" />
  <asp:ImageButton ID="cmdDefault" runat="server" AlternateText="cmdDefault" />
  <asp:Label ID="lblDefault" runat="server" />
  <asp:Label ID="lblCalendarView" runat="server" />
  <asp:DropDownList ID="ddHomeDefault" runat="server" />
  <ao:MonoDataGrid ID="gridChartCategory" runat="server" AutoGenerateColumns="false" ShowFooter="true">
    <Columns>
      <asp:BoundColumn DataField="chart_category_id"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
      <asp:BoundColumn DataField="flag_system"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
      <asp:TemplateColumn HeaderText="Category"><ItemTemplate><asp:TextBox ID="txtChartCategory" runat="server" Text='<%# Eval("name") %>' /><asp:ImageButton ID="lnkChartCategoryDelete" runat="server" CommandName="Delete" AlternateText="Delete" /></ItemTemplate><FooterTemplate><asp:TextBox ID="txtFooterChartCategory" runat="server" /><asp:LinkButton ID="lnkInsert" runat="server" CommandName="Insert" Text="Add" /></FooterTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Active"><ItemTemplate><asp:CheckBox ID="chkActive" runat="server" Checked='<%# Eval("flag_active").ToString() == "1" || Eval("flag_active").ToString() == "True" %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:ButtonColumn CommandName="Update" Text="Save" />
    </Columns>
  </ao:MonoDataGrid>
  <ao:MonoDataGrid ID="gridHomePortals" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundColumn DataField="home_master_item_id"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
      <asp:BoundColumn DataField="description" HeaderText="Portal" />
      <asp:TemplateColumn HeaderText="Active"><ItemTemplate><asp:CheckBox ID="chkActive" runat="server" Checked='<%# Eval("flag_active").ToString() == "1" || Eval("flag_active").ToString() == "True" %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:ButtonColumn CommandName="Update" Text="Save" />
    </Columns>
  </ao:MonoDataGrid>
  <asp:Label ID="lblUserName" runat="server" />
  <asp:Label ID="Label15" runat="server" />
  <asp:ImageButton ID="cmdSaveHomeDefault1" runat="server" AlternateText="cmdSaveHomeDefault1" />
  <asp:LinkButton ID="cmdSaveHomeDefault" runat="server" Text="cmdSaveHomeDefault" />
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
  <asp:HiddenField ID="hdnSecChk" runat="server" />
  <asp:HiddenField ID="hdnUserDetails" runat="server" />
</form>
</body>
</html>
