<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.EventList" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>EventList</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script>
<script type="text/javascript">
  // The delete image of a row: a repeating event asks whether to delete this event only or its whole series.
  function ShowConfirmationDialog(img) {
    var cell = img.parentNode, hid = function (name) { var e = cell.querySelector("input[id*='" + name + "']"); return e ? e.value : ""; };
    document.getElementById("hiddenEventID").value = hid("hdnEventId");
    document.getElementById("hiddenEventRecurrenceID").value = hid("hdnFlagRptId");
    if (hid("hdnFlagRptId")) document.getElementById("pnlDelete").style.display = "";
    else if (confirm("Are you sure you want to delete this event?")) document.getElementById("cmdPnlDeleteCurrentEvent").click();
  }
  // The duplicate image of a row: the page copies the event with its attendees and documents.
  function ShowDuplicateMessage(id) { if (confirm("Do you want to duplicate this event?")) __doPostBack("fpDuplicateRecord", id); }
</script>
</head>
<body>
<form id="form1" runat="server">
  <%-- The code registers scripts through ScriptManager, which under Mono needs one on the page. --%>
  <asp:ScriptManager ID="ScriptManagerStartup" runat="server" />
  <asp:TextBox ID="txtFind" runat="server" />
  <asp:ImageButton ID="cmdFind" runat="server" AlternateText="cmdFind" />
  <asp:LinkButton ID="lnkPrint" runat="server" Text="lnkPrint" />
  <asp:LinkButton ID="lnkCreateEvent" runat="server" Text="New event" OnClientClick="location.href='CalendarDetailView.aspx?SelectedTab=EventDetails&Page=Calendar'; return false;" />
  <asp:LinkButton ID="LnkBtnCalendarView" runat="server" Text="Calendar" OnClientClick="location.href='CalendarDetailView.aspx?Page=Calendar'; return false;" />
  <asp:LinkButton ID="lnkMyList" runat="server" Text="lnkMyList" />
  <asp:LinkButton ID="lnkList" runat="server" Text="lnkList" />
  <asp:LinkButton ID="LinkButton5" runat="server" Text="Find" OnClientClick="location.href='../Search/CalendarEventSearch.aspx?Page=Calendar'; return false;" />
  <asp:LinkButton ID="LinkButton6" runat="server" Text="LinkButton6" />
  <asp:LinkButton ID="lnkPrintEventlist" runat="server" Text="lnkPrintEventlist" />
  <asp:DataGrid ID="gridEventList" runat="server" AutoGenerateColumns="false" AllowPaging="true" PageSize="18" AllowSorting="true">
    <Columns>
      <asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="cmd_copyitem" runat="server" AlternateText="Open" /><asp:Image ID="imgDeleteButton" runat="server" AlternateText="Delete" /><asp:Image ID="imgDuplicateButton" runat="server" AlternateText="Duplicate" /><asp:HiddenField ID="hdnEventId" runat="server" Value='<%# Eval("event_id") %>' /><asp:HiddenField ID="hdnFlagRptId" runat="server" Value='<%# Eval("event_recurrence_id") %>' /><asp:HiddenField ID="hdncreatedbyid" runat="server" Value='<%# Eval("created_by_id") %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:BoundColumn DataField="start_dateTime" HeaderText="Date" SortExpression="start_dateTime" />
      <asp:BoundColumn DataField="name" HeaderText="Event" SortExpression="name" />
      <asp:BoundColumn DataField="event_type" HeaderText="Type" SortExpression="event_type" />
      <asp:BoundColumn DataField="clc_project_number" HeaderText="Project #" SortExpression="clc_project_number" />
      <asp:BoundColumn DataField="clc_project_name" HeaderText="Project Name" SortExpression="clc_project_name" />
      <asp:BoundColumn DataField="clc_eventstatus" HeaderText="Status" SortExpression="clc_eventstatus" />
      <asp:BoundColumn DataField="duration" HeaderText="Hours" SortExpression="duration" />
      <asp:BoundColumn DataField="clc_assigned_user" HeaderText="Users" SortExpression="clc_assigned_user" />
      <asp:BoundColumn DataField="clc_assigned_contact" HeaderText="Contacts" SortExpression="clc_assigned_contact" />
    </Columns>
  </asp:DataGrid>
  <div id="pnlDelete" style="display:none"><asp:Label ID="lblTextDesc" runat="server" /> <asp:Button ID="cmdPnlDeleteCurrentEvent" runat="server" Text="This event only" /> <asp:Button ID="cmdPnlDeletewholeSeries" runat="server" Text="The whole series" /> <asp:Button ID="cmdAlertCancel" runat="server" Text="Cancel" OnClientClick="document.getElementById('pnlDelete').style.display='none'; return false;" /></div>
  <asp:HiddenField ID="hiddenEventID" runat="server" />
  <asp:HiddenField ID="hiddenEventRecurrenceID" runat="server" />
  <asp:HiddenField ID="hdndeleteEvent" runat="server" />
  <asp:HiddenField ID="hdndeleteEventothers" runat="server" />
</form>
</body>
</html>
