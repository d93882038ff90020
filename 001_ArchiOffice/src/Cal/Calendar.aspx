<%@ Page Language="C#" AutoEventWireup="false" Inherits="ElriTec.Calendar" %>
<!DOCTYPE html>
<html>
<head runat="server" id="Head1"><title>Calendar</title>
<style>#calendar table { border-collapse: collapse; } #calendar td { border: 1px solid #ccc; vertical-align: top; width: 14%; height: 70px; } .ev { background: #def; margin: 1px; cursor: move; }</style>
<script type="text/javascript">
  // The calendar view: month, week (agendaWeek) or day (agendaDay) as the page sets HiddenLastView,
  // from the date in txtGotoDate, weeks starting on hdnStartofWeek, weekends shown when
  // chkShowWeekends is ticked. Its events come from CalendarEventFeed.ashx; an event dragged onto
  // another day keeps its time of day and moves there through the UpdateEventTime page method.
  function pad(n) { return (n < 10 ? "0" : "") + n; }
  function iso(d) { return d.getFullYear() + "-" + pad(d.getMonth() + 1) + "-" + pad(d.getDate()); }
  function val(id) { var e = document.getElementById(id); return e ? e.value : ""; }
  function parseAo(s) { // dd-MM-yyyy hh:mm:ss tt
    var p = s.split(/[- :]/), h = parseInt(p[3], 10) % 12 + (p[6] == "PM" ? 12 : 0);
    return new Date(p[2], p[1] - 1, p[0], h, p[4], p[5]);
  }
  function formatAo(d) {
    var h = d.getHours() % 12 || 12;
    return pad(d.getDate()) + "-" + pad(d.getMonth() + 1) + "-" + d.getFullYear() + " " + pad(h) + ":" + pad(d.getMinutes()) + ":" + pad(d.getSeconds()) + " " + (d.getHours() < 12 ? "AM" : "PM");
  }
  var view = val("HiddenLastView") || "month", current = new Date(val("txtGotoDate")) ;
  if (isNaN(current)) current = new Date();
  function range() {
    var first, last, sow = parseInt(val("hdnStartofWeek"), 10) || 0;
    if (view == "agendaDay") { first = new Date(current); last = new Date(current); }
    else if (view == "agendaWeek") { first = new Date(current); first.setDate(first.getDate() - ((first.getDay() - sow + 7) % 7)); last = new Date(first); last.setDate(last.getDate() + 6); }
    else { first = new Date(current.getFullYear(), current.getMonth(), 1); last = new Date(current.getFullYear(), current.getMonth() + 1, 0); }
    return [first, last];
  }
  function loadView(v) {
    if (v) view = v;
    var r = range(), x = new XMLHttpRequest();
    x.open("GET", "CalendarEventFeed.ashx?start=" + iso(r[0]) + "&end=" + iso(r[1]), true);
    x.onload = function () { render(r[0], r[1], JSON.parse(x.responseText)); };
    x.send();
  }
  function move(step) {
    if (view == "agendaDay") current.setDate(current.getDate() + step);
    else if (view == "agendaWeek") current.setDate(current.getDate() + 7 * step);
    else current.setMonth(current.getMonth() + step);
    loadView();
  }
  function render(first, last, events) {
    var weekends = document.getElementById("chkShowWeekends").checked, html = "<table><tr>", day = new Date(first), n = 0;
    for (; day <= last; day.setDate(day.getDate() + 1)) {
      if (n > 0 && n % 7 == 0) html += "</tr><tr>";
      n++;
      if (!weekends && (day.getDay() == 0 || day.getDay() == 6)) continue;
      html += "<td ondragover='event.preventDefault()' ondrop='dropEvent(event,\"" + iso(day) + "\")'>" + day.getDate();
      for (var j = 0; j < events.length; j++) if (iso(parseAo(events[j].start)) == iso(day))
        html += "<div class='ev' draggable='true' ondragstart='event.dataTransfer.setData(\"text\"," + j + ")' ondblclick='openEvent(" + events[j].id + ")'>" + events[j].title + "</div>";
      html += "</td>";
    }
    document.getElementById("calendar").innerHTML = html + "</tr></table>";
    window.calEvents = events;
  }
  function dropEvent(e, isoDay) {
    e.preventDefault();
    var ev = calEvents[e.dataTransfer.getData("text")], s = parseAo(ev.start), en = parseAo(ev.end), p = isoDay.split("-");
    var ns = new Date(p[0], p[1] - 1, p[2], s.getHours(), s.getMinutes(), s.getSeconds());
    var ne = new Date(ns.getTime() + (en - s));
    PageMethods.UpdateEventTime({ id: ev.id, start: formatAo(ns), end: formatAo(ne), Duration: ev.Duration, alldayflag_chktype: ev.alldayflag_chktype }, function () { loadView(); });
  }
  function openEvent(id) { parent.location = "CalendarDetailView.aspx?SelectedTab=EventDetails&Page=Calendar&pEventID=" + id; }
  window.onload = function () { loadView(); };
</script>
</head>
<body id="Body1" runat="server">
<form id="form1" runat="server">
<asp:ScriptManager ID="ScriptManager1" runat="server" EnablePageMethods="true" />
  <asp:HiddenField ID="otherfilters" runat="server" />
  <asp:HiddenField ID="advancedfilters" runat="server" />
  <asp:HiddenField ID="HIDDENdvUsers" runat="server" />
  <asp:HiddenField ID="HIDDENdvContacts" runat="server" />
  <asp:HiddenField ID="HIDDENdvStatus" runat="server" />
  <asp:HiddenField ID="postback" runat="server" />
  <asp:Panel ID="pnlMain" runat="server" />
  <asp:CheckBox ID="chkShowWeekends" runat="server" AutoPostBack="true" Text="Show weekends" />
  <asp:Panel ID="pnlFilters" runat="server" />
  <asp:Panel ID="pnlCBSEvents" runat="server" />
  <asp:CheckBoxList ID="chk_events" runat="server" />
  <asp:Panel ID="Panel5" runat="server" />
  <asp:LinkButton ID="lnkApplyEvents" runat="server" Text="lnkApplyEvents" />
  <asp:LinkButton ID="lnkClearEvents" runat="server" Text="lnkClearEvents" />
  <asp:Panel ID="pblCBSProject" runat="server" />
  <asp:CheckBoxList ID="chk_projecttype" runat="server" />
  <asp:Panel ID="Panel1" runat="server" />
  <asp:LinkButton ID="lnkApplyProject" runat="server" Text="lnkApplyProject" />
  <asp:LinkButton ID="lnkClearProject" runat="server" Text="lnkClearProject" />
  <asp:Panel ID="pnlCBSUsers" runat="server" />
  <asp:CheckBoxList ID="chkUsers" runat="server" />
  <asp:Panel ID="Panel2" runat="server" />
  <asp:LinkButton ID="lnkApplyUsers" runat="server" Text="lnkApplyUsers" />
  <asp:LinkButton ID="lnkClearUsers" runat="server" Text="lnkClearUsers" />
  <asp:Panel ID="pnlCBSContacts" runat="server" />
  <asp:CheckBoxList ID="chkContacts" runat="server" />
  <asp:Panel ID="Panel3" runat="server" />
  <asp:LinkButton ID="lnkApplyContacts" runat="server" Text="lnkApplyContacts" />
  <asp:LinkButton ID="lnkClearContacts" runat="server" Text="lnkClearContacts" />
  <asp:Panel ID="pnlCBSStatus" runat="server" />
  <asp:CheckBoxList ID="chkStatus" runat="server" />
  <asp:Panel ID="Panel4" runat="server" />
  <asp:LinkButton ID="lnkApplyStatus" runat="server" Text="lnkApplyStatus" />
  <asp:LinkButton ID="lnkClearStatus" runat="server" Text="lnkClearStatus" />
  <asp:TextBox ID="txtGotoDate" runat="server" />
  <a href="javascript:move(-1)">&lt;</a> <a href="javascript:loadView('month')">Month</a> <a href="javascript:loadView('agendaWeek')">Week</a> <a href="javascript:loadView('agendaDay')">Day</a> <a href="javascript:move(1)">&gt;</a>
  <div id="calendar" runat="server"></div>
  <table><tr id="Tr2" runat="server"><td></td></tr></table>
  <table><tr><td id="Td2" runat="server"></td></tr></table>
  <asp:DropDownList ID="DDprojectupdate" runat="server" />
  <asp:DropDownList ID="DDtypeupdate" runat="server" />
  <div id="addDialog" runat="server"></div>
  <table id="Table1" runat="server"><tr><td></td></tr></table>
  <table><tr id="Tr1" runat="server"><td></td></tr></table>
  <table><tr><td id="Td1" runat="server"></td></tr></table>
  <asp:DropDownList ID="DDProjectID" runat="server" />
  <asp:DropDownList ID="DDType" runat="server" />
  <div id="jsonDiv" runat="server"></div>
  <input type="hidden" id="hdClient" runat="server" />
  <asp:HiddenField ID="userid" runat="server" />
  <asp:HiddenField ID="ol_client_id" runat="server" />
  <asp:HiddenField ID="HiddenField1" runat="server" />
  <asp:HiddenField ID="HiddenUserid_current" runat="server" />
  <asp:HiddenField ID="HiddenSecuritybits" runat="server" />
  <asp:HiddenField ID="HiddenLastView" runat="server" />
  <asp:HiddenField ID="HiddenStartDate" runat="server" />
  <asp:HiddenField ID="HiddenStartDateUpdate" runat="server" />
  <asp:Panel ID="crInfocontainer" runat="server" />
  <asp:HiddenField ID="CrDecimalSeperator" runat="server" />
  <asp:HiddenField ID="CrGroupSeperator" runat="server" />
  <asp:HiddenField ID="crTestValue" runat="server" />
  <asp:HiddenField ID="CrSymbol" runat="server" />
  <asp:HiddenField ID="AODateFormat" runat="server" />
  <asp:HiddenField ID="hdnStartTime" runat="server" />
  <asp:HiddenField ID="hdnEndTime" runat="server" />
  <asp:HiddenField ID="hdnDuration" runat="server" />
  <asp:HiddenField ID="hdnStartofWeek" runat="server" />
</form>
</body>
</html>
