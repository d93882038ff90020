<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.CalendarDetailView" %>
<!DOCTYPE html>
<html>
<head runat="server" id="Head1"><title>CalendarDetailView</title>
<script type="text/javascript">
  // The tab host: each tab's page opens in its frame; the event tab is given the event of hdnEventId.
  function showTab(name) {
    var tabs = ["Calendar", "EventDetails", "CalendarFilter"];
    for (var i = 0; i < tabs.length; i++) document.getElementById(tabs[i]).style.display = tabs[i] == name ? "" : "none";
    var q = "?Page=Calendar", id = document.getElementById("hdnEventId").value;
    if (name == "EventDetails") {
      if (id) q += "&pEventID=" + encodeURIComponent(id);
      var m = /[?&](ContactAttendee|pEventType)=([^&]*)/g, r; while ((r = m.exec(location.search))) q += "&" + r[1] + "=" + r[2];
    }
    document.getElementById("frm" + name).src = name + ".aspx" + q;
    document.getElementById("hdnSelectedTab").value = name;
  }
  function selectTab() { showTab(document.getElementById("hdnSelectedTab").value || "Calendar"); }
  // Delete: a repeating event asks whether to delete this event only or its whole series.
  function ShowConfirmationDialog() {
    if (!document.getElementById("hdnEventId").value) return;
    if (document.getElementById("hdnRepeating").value) { document.getElementById("panel_details").style.display = ""; }
    else if (confirm("Are you sure you want to delete this event?")) { document.getElementById("cmdPnlDeleteCurrentEvent").click(); }
  }
</script>
</head>
<body id="Body1" runat="server">
<form id="EventDetailsNextPrevious" runat="server">
<asp:ScriptManager ID="ScriptManager1" runat="server" />
  <asp:HiddenField ID="otherfilters" runat="server" />
  <asp:HiddenField ID="advancedfilters" runat="server" />
  <asp:HiddenField ID="postback" runat="server" />
  <asp:HiddenField ID="hdnSelectedTab" runat="server" />
  <asp:HiddenField ID="hdnEventId" runat="server" />
  <asp:HiddenField ID="hdnRepeating" runat="server" />
  <asp:HiddenField ID="hdnEventType" runat="server" />
  <asp:Panel ID="pnlMain" runat="server" />
  <asp:LinkButton ID="lnkPrint" runat="server" Text="lnkPrint" />
  <asp:LinkButton ID="LnkNew" runat="server" Text="New" OnClientClick="document.getElementById('hdnEventId').value=''; showTab('EventDetails'); return false;" />
  <asp:LinkButton ID="lnkDelete" runat="server" Text="lnkDelete" />
  <asp:LinkButton ID="lnkMyList" runat="server" Text="My list" OnClientClick="location.href='EventList.aspx?Page=Calendar&List=MyList'; return false;" />
  <asp:LinkButton ID="LinkButton3" runat="server" Text="Find" OnClientClick="location.href='../Search/CalendarEventSearch.aspx?Page=Calendar'; return false;" />
  <asp:LinkButton ID="LinkButton5" runat="server" Text="Event list" OnClientClick="location.href='EventList.aspx?SelectedTab=EventList&Page=Calendar'; return false;" />
  <asp:LinkButton ID="LinkButton6" runat="server" Text="LinkButton6" />
  <asp:Panel ID="pnlTabBox" runat="server" />
  <asp:Panel ID="Tabs" runat="server"><a href="javascript:showTab('Calendar')">Calendar</a> <a href="javascript:showTab('EventDetails')">Event Details</a> <a href="javascript:showTab('CalendarFilter')">Filter</a> <a href="EventList.aspx?SelectedTab=EventList&amp;Page=Calendar">Event List</a></asp:Panel>
  <asp:Panel ID="Calendar" runat="server" style="display:none"><iframe id="frmCalendar" width="100%" height="600"></iframe></asp:Panel>
  <asp:Panel ID="EventDetails" runat="server" style="display:none"><iframe id="frmEventDetails" width="100%" height="600"></iframe></asp:Panel>
  <asp:Panel ID="CalendarFilter" runat="server" style="display:none"><iframe id="frmCalendarFilter" width="100%" height="600"></iframe></asp:Panel>
  <asp:Panel ID="panel_details" runat="server" style="display:none"><asp:Label ID="lblTextDesc" runat="server" /> <asp:Button ID="cmdPnlDeleteCurrentEvent" runat="server" Text="This event only" /> <asp:Button ID="cmdPnlDeletewholeSeries" runat="server" Text="The whole series" /> <asp:Button ID="cmdAlertCancel" runat="server" Text="Cancel" OnClientClick="document.getElementById('panel_details').style.display='none'; return false;" /></asp:Panel>
  <asp:Label ID="lblcurrent" runat="server" />
  <asp:Label ID="lblresult" runat="server" />
  <asp:HiddenField ID="hdncurrentID" runat="server" />
  <asp:HiddenField ID="hdnIDcollection" runat="server" />
  <asp:HiddenField ID="hdnflagcollection" runat="server" />
  <asp:HiddenField ID="hdnuserid" runat="server" />
  <asp:HiddenField ID="hdndeleteEventothers" runat="server" />
  <asp:HiddenField ID="hdndeleteEvent" runat="server" />
  <asp:HiddenField ID="hdnEditEvent" runat="server" />
  <asp:HiddenField ID="hdnEditEventOthers" runat="server" />
</form>
</body>
</html>
