<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.ProjectEvents" %>
<%@ Register TagPrefix="ao" Namespace="ArchiOffice" Assembly="ArchiOffice" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Project events</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script><style>.hide { display: none; }</style></head>
<body>
<form id="form1" runat="server">
  <asp:ScriptManager ID="ScriptManager1" runat="server" />
  <asp:Label ID="Label4" runat="server" />
  <asp:DropDownList ID="ddl_FilterAssignedUser" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label5" runat="server" />
  <asp:DropDownList ID="dd_typefilter" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label14" runat="server" />
  <asp:DropDownList ID="ddl_FilterAssignedContact" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label13" runat="server" />
  <asp:DropDownList ID="dd_Statusfilter" runat="server" AutoPostBack="true" />
  <asp:TextBox ID="EventFilter_FromDate" runat="server" AutoPostBack="true" />
  <asp:TextBox ID="EventFilter_ToDate" runat="server" AutoPostBack="true" />
  <asp:ImageButton ID="cmdclearDates" runat="server" AlternateText="cmdclearDates" OnClientClick="document.getElementById('EventFilter_FromDate').value='';document.getElementById('EventFilter_ToDate').value='';" />
  <asp:DropDownList ID="ddlrowsno" runat="server" AutoPostBack="true"><asp:ListItem>10</asp:ListItem><asp:ListItem Selected="True">25</asp:ListItem><asp:ListItem>50</asp:ListItem><asp:ListItem>100</asp:ListItem></asp:DropDownList>
  <asp:LinkButton ID="lnknew" runat="server" Text="lnknew" />
  <a id="lnkcmdlist" runat="server">lnkcmdlist</a>
  <asp:Label ID="Label6" runat="server" />
  <asp:Label ID="Label7" runat="server" />
  <asp:Label ID="Label8" runat="server" />
  <asp:Label ID="Label9" runat="server" />
  <asp:Label ID="Label10" runat="server" />
  <asp:Label ID="Label11" runat="server" />
  <asp:Label ID="Label12" runat="server" />
  <asp:TextBox ID="txt_date_Entry" runat="server" />
  <asp:TextBox ID="txt_Start" runat="server" />
  <asp:TextBox ID="txt_hrs" runat="server" />
  <asp:TextBox ID="txt_title" runat="server" />
  <asp:TextBox ID="txtcontactname" runat="server" />
  <asp:TextBox ID="txt_assignedto" runat="server" />
  <asp:Button ID="bt_add" runat="server" Text="bt_add" />
  <asp:DropDownList ID="ddlType" runat="server" />
  <ao:MonoDataGrid ID="grid_event" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowSorting="true">
    <Columns>
      <asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="cmd_EditEvent" runat="server" AlternateText="Edit" /></ItemTemplate></asp:TemplateColumn>
      <asp:BoundColumn DataField="event_type" HeaderText="Type" SortExpression="event_type" />
      <asp:BoundColumn DataField="event_id"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
      <asp:BoundColumn DataField="event_date" HeaderText="Date" SortExpression="event_date" />
      <asp:BoundColumn DataField="start_datetime_timeonly" HeaderText="Start" SortExpression="start_datetime_timeonly" />
      <asp:BoundColumn DataField="end_datetime" HeaderText="End" SortExpression="end_datetime" />
      <asp:BoundColumn DataField="name" HeaderText="Event" SortExpression="name" />
      <asp:BoundColumn DataField="clc_assigned_user" HeaderText="Assigned to" SortExpression="clc_assigned_user" />
      <asp:BoundColumn DataField="clc_assigned_contact" HeaderText="Contact" SortExpression="clc_assigned_contact" />
      <asp:BoundColumn DataField="clc_duration" HeaderText="Duration" SortExpression="clc_duration" />
      <asp:BoundColumn DataField="clc_eventstatus" HeaderText="Status" SortExpression="clc_eventstatus" />
      <asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="cmd_deleteEvent" runat="server" CommandName="Delete" AlternateText="Delete" /></ItemTemplate></asp:TemplateColumn>
      <asp:BoundColumn DataField="created_by_id"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
    </Columns>
  </ao:MonoDataGrid>
  <asp:HiddenField ID="Hiddencontactname" runat="server" />
</form>
</body>
</html>
