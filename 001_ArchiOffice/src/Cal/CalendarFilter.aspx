<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.CalendarFilter" %>
<!DOCTYPE html>
<html>
<head runat="server" id="Head1"><title>CalendarFilter</title>
<style>.hide { display: none; }</style>
</head>
<body>
<form id="form1" runat="server">
  <asp:Label ID="lbl" runat="server" />
  <asp:DropDownList ID="ddlProjectNo" runat="server" AutoPostBack="true" />
  <asp:DropDownList ID="ddlProjectName" runat="server" AutoPostBack="true" />
  <asp:Label ID="lbl1" runat="server" />
  <asp:DropDownList ID="ddlAssignedUser" runat="server" AutoPostBack="true" />
  <asp:Label ID="lbl2" runat="server" />
  <asp:DropDownList ID="ddlAssignedContact" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label5" runat="server" />
  <asp:TextBox ID="txtevent" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label1" runat="server" />
  <asp:DropDownList ID="ddlType" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label2" runat="server" />
  <asp:DropDownList ID="ddlStatus" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label3" runat="server" />
  <asp:TextBox ID="txtFromDate" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label4" runat="server" />
  <asp:TextBox ID="txtdateto" runat="server" AutoPostBack="true" />
  <asp:ImageButton ID="cmdRemoveDateFilter" runat="server" AlternateText="cmdRemoveDateFilter" />
  <asp:DropDownList ID="ddlrowsno" runat="server" AutoPostBack="true"><asp:ListItem>10</asp:ListItem><asp:ListItem Selected="True">25</asp:ListItem><asp:ListItem>50</asp:ListItem><asp:ListItem>100</asp:ListItem></asp:DropDownList>
  <asp:LinkButton ID="lnkList" runat="server" Text="lnkList" />
  <asp:GridView ID="grdCalendar" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowSorting="true">
    <Columns>
      <asp:TemplateField><ItemTemplate><asp:ImageButton ID="cmd_copyitem" runat="server" AlternateText="Open" /></ItemTemplate></asp:TemplateField>
      <asp:BoundField DataField="event_id" ItemStyle-CssClass="hide" HeaderStyle-CssClass="hide" />
      <asp:BoundField DataField="start_datetime" HeaderText="Date" SortExpression="start_datetime" />
      <asp:BoundField DataField="name" HeaderText="Event" SortExpression="name" />
      <asp:BoundField DataField="event_type" HeaderText="Type" SortExpression="event_type" />
      <asp:BoundField DataField="project_number" HeaderText="Project #" SortExpression="project_number" />
      <asp:BoundField DataField="project_name" HeaderText="Project Name" SortExpression="project_name" />
      <asp:BoundField DataField="clc_eventstatus" HeaderText="Status" SortExpression="clc_eventstatus" />
      <asp:BoundField DataField="clc_assigned_user" HeaderText="Users" SortExpression="clc_assigned_user" />
      <asp:BoundField DataField="clc_assigned_contact" HeaderText="Contacts" SortExpression="clc_assigned_contact" />
      <asp:BoundField DataField="duration" HeaderText="Hours" SortExpression="duration" />
    </Columns>
  </asp:GridView>
</form>
</body>
</html>
