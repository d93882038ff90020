<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.UsersDashBoardsDefault" %>
<%@ Register TagPrefix="ao" Namespace="ArchiOffice" Assembly="ArchiOffice" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>security_access_UserDashBoards2_Default</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script><style>.hide { display: none; }</style></head>
<body>
<form id="form1" runat="server">
  <div id="divMessage"></div>
  <asp:ScriptManager ID="ScriptManagerStartup" runat="server" />
  <asp:Panel ID="pnlTB" runat="server" />
  <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
  <asp:ImageButton ID="cmdClose" runat="server" AlternateText="cmdClose" OnClientClick="window.close(); return false;" />
  <asp:LinkButton ID="lnkClose" runat="server" Text="lnkClose" OnClientClick="window.close(); return false;" />
  <asp:Panel ID="pnlMain" runat="server" />
  <asp:Label ID="Label1" runat="server" />
  <asp:Label ID="Label2" runat="server" />
  <asp:Label ID="Label3" runat="server" />
  <asp:Label ID="Label4" runat="server" />
  <asp:DropDownList ID="ddHomeDefault" runat="server" />
  <ao:MonoDataGrid ID="gridExisting" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundColumn DataField="home_id"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
      <asp:ButtonColumn CommandName="Select" Text="Select" />
      <asp:BoundColumn DataField="home_name" HeaderText="Name" />
      <asp:BoundColumn DataField="home_desc" HeaderText="Description" />
      <asp:BoundColumn DataField="home_master_id"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
    </Columns>
  </ao:MonoDataGrid>
  <asp:Label ID="lblUserName" runat="server" />
  <asp:Label ID="Label5" runat="server" />
  <asp:Button ID="btnAddNew" runat="server" Text="btnAddNew" />
  <asp:Button ID="btnDuplicate" runat="server" Text="btnDuplicate" />
  <asp:Button ID="btnDelete" runat="server" Text="btnDelete" />
  <asp:TextBox ID="txtName" runat="server" />
  <asp:TextBox ID="txtDesc" runat="server" />
  <asp:TextBox ID="txtallowedElements" runat="server" />
  <asp:Label ID="lblName" runat="server" />
  <asp:Label ID="lblDesc" runat="server" />
  <asp:Label ID="Label8" runat="server" />
  <asp:Label ID="lblElements" runat="server" />
  <asp:Label ID="lblElementsAllowed" runat="server" />
  <asp:Label ID="lblsecurity_msg" runat="server" />
  <asp:DropDownList ID="ddLayoutUsed" runat="server" AutoPostBack="true" />
  <ao:MonoDataGrid ID="gridElements" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundColumn DataField="home_element_id"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
      <asp:BoundColumn DataField="element_form_id"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
      <asp:TemplateColumn HeaderText="Element"><ItemTemplate><asp:DropDownList ID="ddSelectedElement" runat="server" /><asp:HiddenField ID="hiddenElementType" runat="server" Value='<%# Eval("element_type") %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:ButtonColumn CommandName="Update" Text="Save" />
    </Columns>
  </ao:MonoDataGrid>
  <asp:ImageButton ID="cmdSave" runat="server" AlternateText="cmdSave" />
</form>
</body>
</html>
