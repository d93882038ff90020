<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.WorkGroupReports" %>
<%@ Register TagPrefix="ao" Namespace="ArchiOffice" Assembly="ArchiOffice" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>WorkGroupReports</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script><style>.hide { display: none; }</style><script type="text/javascript">
  // One default workgroup: checking one box clears the others.
  function fnCheckUnCheck(id) { var c = document.getElementById(id); if (!c.checked) return; var all = document.querySelectorAll('input[type=checkbox][id*=chkDefault]'); for (var i = 0; i < all.length; i++) if (all[i].id != id && all[i].checked) { all[i].checked = false; fpSetRowChangedState(all[i]); } }
</script>
</head>
<body>
<form id="form1" runat="server">
  <div id="divMessage"></div>
  <asp:ScriptManager ID="ScriptManagerStartup" runat="server" />
  <asp:Label ID="Label1" runat="server" />
  <asp:ImageButton ID="btnNew" runat="server" AlternateText="btnNew" />
  <ao:MonoDataGrid ID="gridGroup" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundColumn DataField="security_group_id"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
      <asp:TemplateColumn HeaderText="Workgroup" SortExpression="name"><ItemTemplate><asp:TextBox ID="txtname" runat="server" Text='<%# Eval("name") %>' /><asp:HiddenField ID="hdnRowChanged" runat="server" /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Default"><ItemTemplate><asp:CheckBox ID="chkDefault" runat="server" Checked='<%# Eval("is_default").ToString() == "1" || Eval("is_default").ToString() == "True" %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:ButtonColumn CommandName="Select" Text="Select" />
      <asp:TemplateColumn><ItemTemplate><asp:LinkButton ID="lnkDel" runat="server" CommandName="Delete"><asp:Image ID="lnkDelete" runat="server" AlternateText="Delete" /></asp:LinkButton></ItemTemplate></asp:TemplateColumn>
      <asp:BoundColumn DataField="is_default"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
      <asp:BoundColumn DataField="USG_ID"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
    </Columns>
  </ao:MonoDataGrid>
  <asp:ImageButton ID="btnAddRecord" runat="server" AlternateText="btnAddRecord" />
  <asp:Label ID="lblPrivileges" runat="server" />
  <asp:DropDownList ID="ddType" runat="server" AutoPostBack="true" />
  <asp:ImageButton ID="cmdSave" runat="server" AlternateText="cmdSave" />
  <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
  <ao:MonoDataGrid ID="gridReport" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundColumn DataField="security_group_report_id"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
      <asp:BoundColumn DataField="is_allowed"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
      <asp:TemplateColumn HeaderText="Allowed"><ItemTemplate><asp:CheckBox ID="chkAllowed" runat="server" Checked='<%# Eval("is_allowed").ToString() == "1" || Eval("is_allowed").ToString() == "True" %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:BoundColumn DataField="report_id"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
      <asp:BoundColumn DataField="name" HeaderText="Report" />
    </Columns>
  </ao:MonoDataGrid>
  <asp:HiddenField ID="hdnBufferState" runat="server" />
</form>
</body>
</html>
