<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.ProjectMiscellaneous" %>
<%@ Register TagPrefix="ao" Namespace="ArchiOffice" Assembly="ArchiOffice" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>ProjectMiscellaneous</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script><style>.hide { display: none; }</style></head>
<body>
<form id="form1" runat="server">
  <div id="divMessage"></div>
  <asp:ScriptManager ID="ScriptManagerStartup" runat="server" />
  <asp:Panel ID="Panel1" runat="server" />
  <asp:ImageButton ID="btnUpdate" runat="server" AlternateText="btnUpdate" />
  <asp:ImageButton ID="btnNew" runat="server" AlternateText="btnNew" />
  <asp:Label ID="Label1" runat="server" />
  <asp:Panel ID="Panel4" runat="server" />
  <ao:MonoDataGrid ID="gridMisc" runat="server" AutoGenerateColumns="false" AllowSorting="true">
    <Columns>
      <asp:BoundColumn DataField="pref_project_custom_field_id"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
      <asp:TemplateColumn HeaderText="Field" SortExpression="field_name"><ItemTemplate><asp:TextBox ID="txtfield_name" runat="server" Text='<%# Eval("field_name") %>' /><asp:HiddenField ID="hdnRowChanged" runat="server" /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Use" SortExpression="flag_use"><ItemTemplate><asp:CheckBox ID="chkflag_use" runat="server" Checked='<%# Eval("flag_use").ToString() == "1" || Eval("flag_use").ToString() == "True" %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:ButtonColumn CommandName="Delete" Text="Delete" />
    </Columns>
  </ao:MonoDataGrid>
  <asp:ImageButton ID="btnAddRecord" runat="server" AlternateText="btnAddRecord" />
  <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
  <asp:HiddenField ID="hdnBufferState" runat="server" />
</form>
</body>
</html>
