<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.ProjectDefaults" %>
<%@ Register TagPrefix="ao" Namespace="ArchiOffice" Assembly="ArchiOffice" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>ProjectDefaults</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script><style>.hide { display: none; }</style></head>
<body>
<form id="form1" runat="server">
  <div id="divMessage"></div>
  <asp:ScriptManager ID="ScriptManagerStartup" runat="server" />
  <asp:Panel ID="Panel1" runat="server" />
  <asp:Panel ID="Panel2" runat="server" />
  <asp:DropDownList ID="ddList" runat="server" AutoPostBack="true"><asp:ListItem Value="24">Departments</asp:ListItem><asp:ListItem Value="14">Drawing Status</asp:ListItem><asp:ListItem Value="7">Note Types</asp:ListItem><asp:ListItem Value="3">Project Types</asp:ListItem></asp:DropDownList>
  <asp:ImageButton ID="btnNew" runat="server" AlternateText="btnNew" />
  <asp:Panel ID="Panel4" runat="server" />
  <ao:MonoDataGrid ID="gridDefault" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundColumn DataField="vl_values_id"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
      <asp:TemplateColumn HeaderText="Description"><ItemTemplate><asp:TextBox ID="txtDescription" runat="server" Text='<%# Eval("description") %>' /><asp:HiddenField ID="hdnRowChanged" runat="server" /></ItemTemplate></asp:TemplateColumn>
      <asp:ButtonColumn CommandName="Delete" Text="Delete" />
    </Columns>
  </ao:MonoDataGrid>
  <asp:ImageButton ID="btnAddRecord" runat="server" AlternateText="btnAddRecord" />
  <asp:Panel ID="Panel3" runat="server" />
  <asp:ImageButton ID="cmdSave" runat="server" AlternateText="cmdSave" />
  <asp:Label ID="Label1" runat="server" />
  <asp:Label ID="Label2" runat="server" />
  <asp:TextBox ID="txtProjectNumber" runat="server" />
  <asp:ImageButton ID="btnPrjNum" runat="server" AlternateText="btnPrjNum" />
  <asp:Label ID="Label3" runat="server" />
  <asp:TextBox ID="txtDefaultUnit" runat="server" />
  <asp:ImageButton ID="btnDefaultUnit" runat="server" AlternateText="btnDefaultUnit" />
  <asp:CheckBox ID="chkUseContactsAddress" runat="server" />
  <asp:Label ID="Label4" runat="server" />
  <asp:TextBox ID="txtDepartment" runat="server" />
  <asp:Label ID="Label5" runat="server" />
  <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
  <asp:HiddenField ID="hdnBufferState" runat="server" />
</form>
</body>
</html>
