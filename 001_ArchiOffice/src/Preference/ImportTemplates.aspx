<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.ImportTemplates" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>ImportTemplates</title><style>.hide { display: none; }</style></head>
<body>
<form id="form1" runat="server">
  <asp:ScriptManager ID="ScriptManagerStartup" runat="server" />
  <asp:SqlDataSource ID="SQLDS" runat="server" />
  <asp:Panel ID="pnlTB" runat="server" />
  <asp:Label ID="Label12" runat="server" />
  <asp:Panel ID="Panel1" runat="server" />
  <asp:Label ID="Label13" runat="server" />
  <asp:DropDownList ID="ddType" runat="server" AutoPostBack="true"><asp:ListItem Value="00000001-0000-0000-0000-000000000000">Contacts</asp:ListItem><asp:ListItem Value="00000002-0000-0000-0000-000000000000">Projects</asp:ListItem></asp:DropDownList>
  <asp:Label ID="Label14" runat="server" />
  <asp:DropDownList ID="ddTemplate" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label15" runat="server" />
  <asp:TextBox ID="txtTitle" runat="server" />
  <asp:ImageButton ID="cmdSave" runat="server" AlternateText="cmdSave" />
  <asp:Label ID="Label16" runat="server" />
  <asp:TextBox ID="txtDescription" runat="server" />
  <asp:Label ID="Label17" runat="server" />
  <asp:ImageButton ID="btnAddTemplate" runat="server" AlternateText="btnAddTemplate" />
  <asp:ImageButton ID="btnRunTemplate" runat="server" AlternateText="btnRunTemplate" />
  <asp:ImageButton ID="btnRemoveTempalte" runat="server" AlternateText="btnRemoveTempalte" />
  <asp:Panel ID="pnlSource" runat="server">
    <asp:Label ID="Label18" runat="server" />
    <asp:ImageButton ID="btnDuplicateDestFields" runat="server" AlternateText="btnDuplicateDestFields" />
    <asp:ImageButton ID="btnLoadSourceFields" runat="server" AlternateText="btnLoadSourceFields" />
    <asp:ImageButton ID="btnDeleteNonMatched" runat="server" AlternateText="btnDeleteNonMatched" />
    <asp:ImageButton ID="btnNew" runat="server" AlternateText="btnNew" />
    <asp:GridView ID="gridSource" runat="server" AutoGenerateColumns="false" ShowFooter="true">
      <Columns>
        <asp:BoundField DataField="import_source_id"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundField>
        <asp:TemplateField><ItemTemplate></ItemTemplate></asp:TemplateField>
        <asp:TemplateField HeaderText="Source"><ItemTemplate><asp:TextBox ID="txtfield_name" runat="server" Text='<%# Eval("field_name") %>' /></ItemTemplate><FooterTemplate><asp:TextBox ID="txtFooterDescription" runat="server" /><asp:LinkButton ID="lnkInsert" runat="server" CommandName="Insert" Text="Add" /></FooterTemplate></asp:TemplateField>
        <asp:CommandField ShowDeleteButton="true" />
        <asp:ButtonField CommandName="Update" Text="Save" />
      </Columns>
    </asp:GridView>
  </asp:Panel>
  <asp:Panel ID="pnlDest" runat="server">
    <asp:Label ID="Label19" runat="server" />
    <asp:GridView ID="gridDest" runat="server" AutoGenerateColumns="false">
      <Columns>
        <asp:BoundField DataField="import_destination_id"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundField>
        <asp:BoundField DataField="field_name" HeaderText="Destination" />
        <asp:BoundField DataField="field_type" HeaderText="Type" />
      </Columns>
    </asp:GridView>
  </asp:Panel>
</form>
</body>
</html>
