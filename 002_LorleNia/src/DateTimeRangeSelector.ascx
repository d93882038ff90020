<%@ Control Language="C#" AutoEventWireup="false" Inherits="LorleNia.DateTimeRangeSelector" %>
<asp:DropDownList ID="ddlrange" runat="server">
  <asp:ListItem Value="-None-" />
  <asp:ListItem Value="Custom" />
  <asp:ListItem Value="This Week to Date" />
  <asp:ListItem Value="This Month to Date" />
  <asp:ListItem Value="This Quarter to Date" />
  <asp:ListItem Value="This Year to Date" />
  <asp:ListItem Value="This Year" />
  <asp:ListItem Value="Last Week" />
  <asp:ListItem Value="Last Month" />
  <asp:ListItem Value="Last Quarter" />
  <asp:ListItem Value="Last Year" />
  <asp:ListItem Value="Last 12 Month" />
</asp:DropDownList>
<%-- Dates typed make the range Custom; a named range gives its own dates (gp_selStaticDate). --%>
<asp:TextBox ID="txtfromdate" runat="server" onchange="document.getElementById(this.id.replace(/txtfromdate$/, 'ddlrange')).value = 'Custom';" />
<asp:TextBox ID="txttodate" runat="server" onchange="document.getElementById(this.id.replace(/txttodate$/, 'ddlrange')).value = 'Custom';" />
<asp:HiddenField ID="AODateFormat" runat="server" />
<asp:TextBox ID="txtPostback" runat="server" />
