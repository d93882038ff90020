<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.ProjectRoles" %>
<%@ Register TagPrefix="ao" Namespace="ArchiOffice" Assembly="ArchiOffice" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>ProjectRoles</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script><style>.hide { display: none; }</style></head>
<body>
<form id="form1" runat="server">
  <div id="divMessage"></div>
  <asp:ScriptManager ID="ScriptManagerStartup" runat="server" />
  <asp:Label ID="l1" runat="server" />
  <asp:Panel ID="Panel1" runat="server" />
  <asp:DropDownList ID="ddList" runat="server" AutoPostBack="true"><asp:ListItem Value="4">Team Member Roles</asp:ListItem><asp:ListItem Value="5">Contact Roles</asp:ListItem></asp:DropDownList>
  <asp:ImageButton ID="btnNew" runat="server" AlternateText="btnNew" />
  <asp:Panel ID="Panel4" runat="server" />
  <ao:MonoDataGrid ID="gridRoles" runat="server" AutoGenerateColumns="false" AllowSorting="true">
    <Columns>
      <asp:BoundColumn DataField="vl_values_id"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
      <asp:TemplateColumn HeaderText="Role" SortExpression="description"><ItemTemplate><asp:TextBox ID="txtDescription" runat="server" Text='<%# Eval("description") %>' /><asp:HiddenField ID="hdnRowChanged" runat="server" /></ItemTemplate></asp:TemplateColumn>
      <asp:ButtonColumn CommandName="Delete" Text="Delete" />
    </Columns>
  </ao:MonoDataGrid>
  <asp:ImageButton ID="btnAddRecord" runat="server" AlternateText="btnAddRecord" />
  <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
  <asp:HiddenField ID="hdnBufferState" runat="server" />
</form>
</body>
</html>
