<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.SystemDefaults" %>
<%@ Register TagPrefix="ao" Namespace="ArchiOffice" Assembly="ArchiOffice" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>SystemDefaults</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script><style>.hide { display: none; }</style></head>
<body>
<form id="form1" runat="server">
  <div id="divMessage"></div>
  <asp:ScriptManager ID="ScriptManagerStartup" runat="server" />
  <asp:Label ID="l1" runat="server" />
  <asp:Panel ID="Panel1" runat="server" />
  <asp:DropDownList ID="DropDownList1" runat="server" AutoPostBack="true">
    <asp:ListItem Value="11">Countries</asp:ListItem>
    <asp:ListItem Value="21">Phone Number Formats</asp:ListItem>
    <asp:ListItem Value="10">States</asp:ListItem>
  </asp:DropDownList>
  <asp:ImageButton ID="btnNew" runat="server" AlternateText="btnNew" />
  <asp:Label ID="lblheader" runat="server" />
  <ao:MonoDataGrid ID="gridDefault" runat="server" AutoGenerateColumns="false" AllowSorting="true">
    <Columns>
      <asp:BoundColumn DataField="vl_values_id"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
      <asp:TemplateColumn HeaderText="Description" SortExpression="description"><ItemTemplate><asp:TextBox ID="txtDescription" runat="server" Text='<%# Eval("description") %>' /><asp:HiddenField ID="hdnRowChanged" runat="server" /></ItemTemplate></asp:TemplateColumn>
      <asp:ButtonColumn CommandName="Delete" Text="Delete" />
    </Columns>
  </ao:MonoDataGrid>
  <asp:Label ID="lblReportCenter" runat="server" />
  <asp:TextBox ID="txtReportCenterURL" runat="server" />
  <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
  <asp:ImageButton ID="btnAddRecord" runat="server" AlternateText="btnAddRecord" />
  <asp:DropDownList ID="ddStartOfWeek" runat="server">
    <asp:ListItem Value="1">Sunday</asp:ListItem>
    <asp:ListItem Value="2">Monday</asp:ListItem>
    <asp:ListItem Value="3">Tuesday</asp:ListItem>
    <asp:ListItem Value="4">Wednesday</asp:ListItem>
    <asp:ListItem Value="5">Thursday</asp:ListItem>
    <asp:ListItem Value="6">Friday</asp:ListItem>
    <asp:ListItem Value="7">Saturday</asp:ListItem>
  </asp:DropDownList>
  <asp:HiddenField ID="hdnBufferState" runat="server" />
</form>
</body>
</html>
