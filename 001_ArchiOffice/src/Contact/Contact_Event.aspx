<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.Contact_Event" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Contact_Event</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script>
<style>.hide { display: none; }</style>
<script type="text/javascript">
  // Save without the log's date, start time, hours or type.
  function validation() { alert('Please enter the date, the start time, the hours and the type.'); }
</script>
</head>
<body>
<%-- The form is not "form": under Mono that name matches Page.Form as well (case-insensitive) and fails. --%>
<form id="frmContactEvent" runat="server">
  <%-- The code registers scripts through ScriptManager, which under Mono needs one on the page. --%>
  <asp:ScriptManager ID="ScriptManagerStartup" runat="server" />
  <div id="Div_Filter" runat="server"></div>
  <asp:Label ID="Label1" runat="server" />
  <asp:TextBox ID="EventFilter_FromDate" runat="server" AutoPostBack="true" />
  <asp:TextBox ID="EventFilter_ToDate" runat="server" AutoPostBack="true" />
  <asp:ImageButton ID="clr_filter" runat="server" AlternateText="clr_filter" />
  <asp:DropDownList ID="dd_Events_projectfilter" runat="server" AutoPostBack="true" />
  <asp:DropDownList ID="dd_Assigned" runat="server" AutoPostBack="true" />
  <asp:DropDownList ID="dd_typefilter" runat="server" AutoPostBack="true" />
  <asp:LinkButton ID="lnk_New" runat="server" Text="lnk_New" />
  <asp:LinkButton ID="lnk_list" runat="server" Text="lnk_list" />
  <asp:TextBox ID="date_Entry" runat="server" />
  <asp:TextBox ID="txt_Start" runat="server" />
  <asp:TextBox ID="txt_hrs" runat="server" />
  <asp:TextBox ID="txt_title" runat="server" />
  <asp:TextBox ID="txt_project" runat="server" />
  <asp:HiddenField ID="Hidden_project" runat="server" />
  <asp:TextBox ID="txt_Proj_Name" runat="server" />
  <asp:HiddenField ID="Hidden_Proj_Name" runat="server" />
  <asp:TextBox ID="txt_assignedto" runat="server" />
  <asp:TextBox ID="txt_Type" runat="server" />
  <asp:HiddenField ID="Hidden_Type" runat="server" />
  <asp:Button ID="bt_add" runat="server" Text="bt_add" />
  <asp:GridView ID="grid_event" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowSorting="true">
    <Columns>
      <asp:TemplateField><ItemTemplate><asp:ImageButton ID="cmd_editEvent" runat="server" AlternateText="Edit" /><asp:ImageButton ID="cmd_delete" runat="server" AlternateText="Delete" CommandName="Delete" CommandArgument='<%# Eval("Event_id") %>' /></ItemTemplate></asp:TemplateField>
      <asp:BoundField DataField="Event_id" ItemStyle-CssClass="hide" HeaderStyle-CssClass="hide" />
      <asp:BoundField DataField="Date" HeaderText="Date" SortExpression="Date" />
      <asp:BoundField DataField="Start_time" HeaderText="Start" SortExpression="Start_time" />
      <asp:BoundField DataField="duration" HeaderText="Hrs" SortExpression="duration" />
      <asp:BoundField DataField="Title" HeaderText="Title" SortExpression="Title" />
      <asp:BoundField DataField="project_number" HeaderText="Project #" SortExpression="project_number" />
      <asp:BoundField DataField="project_name" HeaderText="Project Name" SortExpression="project_name" />
      <asp:BoundField DataField="assigned_to" HeaderText="Assigned" SortExpression="assigned_to" />
      <asp:BoundField DataField="Type" HeaderText="Type" SortExpression="Type" />
      <asp:BoundField DataField="status" HeaderText="Status" SortExpression="status" />
    </Columns>
  </asp:GridView>
</form>
<script type="text/javascript">
  // The project and the type picked from the lists the page keeps: their ids for the save.
  teTypeAhead('txt_project', function (id) { document.getElementById('Hidden_project').value = id; }, 'Project_ajax');
  teTypeAhead('txt_Type', function (id) { document.getElementById('Hidden_Type').value = id; }, 'dt_eventtype');
</script>
</body>
</html>
