<%@ Control Language="C#" AutoEventWireup="false" Inherits="LorleNia.DateTimeRangeSelector" %>
<asp:DropDownList ID="ddlrange" runat="server">
  <asp:ListItem Value="-None-" />
  <asp:ListItem Value="Custom" />
</asp:DropDownList>
<asp:TextBox ID="txtfromdate" runat="server" />
<asp:TextBox ID="txttodate" runat="server" />
<asp:HiddenField ID="AODateFormat" runat="server" />
<asp:TextBox ID="txtPostback" runat="server" />
