<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.EventDetails" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>EventDetails</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script>
<style>.hide { display: none; }</style>
<script type="text/javascript">
  // Hours of the event from its start and end times (txtHrs is read-only and saved as it stands).
  function fp_CalcHours() {
    function m(t) { var p = /(\d+):(\d+)\s*(AM|PM)?/i.exec(t || ""); if (!p) return null; var h = parseInt(p[1], 10) % 12; if ((p[3] || "").toUpperCase() == "PM") h += 12; else if (!p[3]) h = parseInt(p[1], 10); return h * 60 + parseInt(p[2], 10); }
    var s = m(document.getElementById("txtStartTime").value), e = m(document.getElementById("txtEndTime").value);
    document.getElementById("txtHrs").value = (s == null || e == null) ? "" : ((e - s) / 60).toFixed(2);
  }
  // The Repeat link: opens the repeat dialog for a saved event (the link is enabled once the event is saved).
  function OpenRepeatEventPopUpWindow(pDate, pStart, pEnd, pEventID, pRecurrenceID, pEnabled, pHrs, pSelectedDate) {
    if (pEnabled != "True" || pEventID == "") return;
    var q = "pEventID=" + pEventID + "&pRecurrenceID=" + encodeURIComponent(pRecurrenceID) + "&pDate=" + encodeURIComponent(pDate) +
            "&pStart=" + encodeURIComponent(pStart) + "&pEnd=" + encodeURIComponent(pEnd);
    var w = window.open("../Cal/RepeatEvent.aspx?" + q, "RepeatEvent", "status=0,top=120,left=70,toolbar=0,width=520,height=320,scrollbars=0,resizable=0");
    w.focus();
  }
  // A saved event shown again saves itself: a later change to its name, date, times, hours, notes or status boxes saves the event.
  function Save() {
    var boxes = ["txtEventID", "txtDate", "txtStartTime", "txtEndTime", "txtHrs", "txtDescription", "chkstatus", "ChkAllDay"];
    document.getElementById("hdnBufferState").value = "0";
    document.forms[0].addEventListener("change", function (e) {
      if (boxes.indexOf(e.target.id) < 0) return;
      document.getElementById("hdnBufferState").value = "1";
      __doPostBack("lnkSave", "");
    });
  }
  // The project number list and the project name list show the same project.
  function OnChangeProjectID(pFrom) {
    document.getElementById("ddProjectName").value = document.getElementById("DDProjectID").value;
  }
  // Create slip when several attendees are on the project's team: the slip is for one of them, picked in the dialog
  // (the dialog's third argument), or for the user.
  function ShowConfirmationDialog(link) {
    var pick = confirm("Several team members attend this event. Choose the team member the slip is for?\n(Cancel: the slip is yours.)");
    var w = window.open("../Cal/CalendarSlips.aspx?arguments=" + document.getElementById("DDProjectID").value + "," + document.getElementById("hdnEventId").value + "," + (pick ? "True" : "False"),
      "calenderslipDailogue", "status=0,top=120,left=70,toolbar=0,width=630,height=350,scrollbars=0,resizable=0");
    w.focus();
  }
  // The assign links (documents, others): the search page opens in the whole window, out of the calendar's tab frame.
  function fpRedirect(url) { window.top.location.href = url; }
</script>
</head>
<body>
<form id="form1" runat="server">
  <div id="divMessage"></div>
  <%-- The code registers scripts through ScriptManager, which under Mono needs one on the page. --%>
  <asp:ScriptManager ID="ScriptManagerStartup" runat="server" />
  <asp:Panel ID="PnlMainPanel" runat="server" />
  <asp:Label ID="lblAppointment" runat="server" />
  <asp:Panel ID="pnlactionstrip" runat="server" />
  <asp:ImageButton ID="ImageBtnSave" runat="server" AlternateText="ImageBtnSave" />
  <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
  <asp:Panel ID="PnlContainer" runat="server" />
  <asp:CheckBox ID="chkActiveOnly" runat="server" AutoPostBack="true" Text="Active projects only" />
  <asp:HyperLink ID="lblProjectID" runat="server" />
  <asp:DropDownList ID="DDProjectID" runat="server" AutoPostBack="true" />
  <asp:DropDownList ID="ddProjectName" runat="server" AutoPostBack="true" />
  <asp:Label ID="lblEventID" runat="server" />
  <asp:TextBox ID="txtEventID" runat="server" />
  <asp:Label ID="lblType" runat="server" />
  <asp:DropDownList ID="DDType" runat="server" AutoPostBack="true" />
  <asp:Image ID="imgconflict" runat="server" />
  <asp:Label ID="lblDate" runat="server" />
  <asp:TextBox ID="txtDate" runat="server" />
  <asp:CheckBox ID="chkstatus" runat="server" />
  <span id="lnkStatus" style="display: none"></span>
  <asp:LinkButton ID="lnkViewSubmittal" runat="server" Text="lnkViewSubmittal" />
  <asp:LinkButton ID="LnkRepeatEvent" runat="server" Text="LnkRepeatEvent" />
  <asp:CheckBox ID="chkOutlook" runat="server" AutoPostBack="true" />
  <asp:Label ID="lblStart" runat="server" />
  <asp:Label ID="lblEnd" runat="server" />
  <asp:CheckBox ID="ChkAllDay" runat="server" />
  <asp:Label ID="lblHrs" runat="server" />
  <asp:TextBox ID="txtHrs" runat="server" />
  <asp:TextBox ID="txtDescription" runat="server" TextMode="MultiLine" />
  <asp:Label ID="lblNotes" runat="server" />
  <asp:TextBox ID="txtStartTime" runat="server" onchange="fp_CalcHours()" />
  <asp:TextBox ID="txtEndTime" runat="server" onchange="fp_CalcHours()" />
  <asp:Panel ID="panelDocContainer" runat="server" />
  <asp:LinkButton ID="lnkAssignDoc" runat="server" Text="lnkAssignDoc" />
  <asp:DataGrid ID="grid_Documents" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundColumn DataField="event_document_id" ItemStyle-CssClass="hide" HeaderStyle-CssClass="hide" />
      <asp:BoundColumn DataField="document_id" ItemStyle-CssClass="hide" HeaderStyle-CssClass="hide" />
      <asp:BoundColumn DataField="file_unc_path" ItemStyle-CssClass="hide" HeaderStyle-CssClass="hide" />
      <asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="cmd_deleteDoc" runat="server" AlternateText="Delete" CommandName="Delete" /><asp:ImageButton ID="lnkEditDoc" runat="server" AlternateText="Edit" /></ItemTemplate></asp:TemplateColumn>
      <asp:BoundColumn DataField="Title" HeaderText="Title" />
      <asp:BoundColumn DataField="Description" HeaderText="Description" />
      <asp:BoundColumn DataField="Date" HeaderText="Date" />
      <asp:BoundColumn DataField="clc_file_type" ItemStyle-CssClass="hide" HeaderStyle-CssClass="hide" />
    </Columns>
  </asp:DataGrid>
  <asp:Panel ID="PnlContainer2" runat="server" />
  <asp:Panel ID="Panel1" runat="server" />
  <asp:DataGrid ID="gridEventAttendee" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundColumn DataField="event_attendee_id" ItemStyle-CssClass="hide" HeaderStyle-CssClass="hide" />
      <asp:TemplateColumn HeaderText="Attendee"><ItemTemplate><asp:TextBox ID="txtclc_user_name" runat="server" Text='<%# Eval("clc_user_name") %>' ReadOnly="true" /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Description"><ItemTemplate><asp:TextBox ID="txtdescription" runat="server" Text='<%# Eval("description") %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="lnkDelete" runat="server" AlternateText="Delete" CommandName="Delete" /><asp:HiddenField ID="hndconflict" runat="server" Value='<%# Eval("clc_event_conflict") %>' /><asp:Image ID="imgconflictdate" runat="server" AlternateText="Conflict" /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="lnkUpdate" runat="server" AlternateText="Update" CommandName="Update" /></ItemTemplate></asp:TemplateColumn>
      <asp:BoundColumn DataField="user_id" ItemStyle-CssClass="hide" HeaderStyle-CssClass="hide" />
      <asp:BoundColumn DataField="linkContact" ItemStyle-CssClass="hide" HeaderStyle-CssClass="hide" />
    </Columns>
  </asp:DataGrid>
  <asp:LinkButton ID="LnkAssignOthersC" runat="server" Text="LnkAssignOthersC" />
  <asp:Panel ID="PnlContainer3" runat="server" />
  <asp:Panel ID="Panel2" runat="server" />
  <asp:DataGrid ID="gridteam_projects" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundColumn DataField="user_id" ItemStyle-CssClass="hide" HeaderStyle-CssClass="hide" />
      <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="chkAssignTeam" runat="server" /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Team member"><ItemTemplate><asp:TextBox ID="txtuser_logon" runat="server" Text='<%# Eval("user_logon") %>' ReadOnly="true" /></ItemTemplate></asp:TemplateColumn>
      <asp:BoundColumn DataField="member_role" HeaderText="Role" />
      <asp:BoundColumn DataField="project_default" ItemStyle-CssClass="hide" HeaderStyle-CssClass="hide" />
      <asp:BoundColumn DataField="contact_id" ItemStyle-CssClass="hide" HeaderStyle-CssClass="hide" />
      <asp:BoundColumn DataField="EAID" ItemStyle-CssClass="hide" HeaderStyle-CssClass="hide" />
    </Columns>
  </asp:DataGrid>
  <asp:LinkButton ID="LnkCreateSlip" runat="server" Text="LnkCreateSlip" />
  <asp:LinkButton ID="LnkAssignTeam" runat="server" Text="LnkAssignTeam" />
  <asp:ImageButton ID="btnDeleteAttendeeTeam" runat="server" AlternateText="btnDeleteAttendeeTeam" />
  <asp:Panel ID="PnlContainer4" runat="server" />
  <asp:Panel ID="Panel3" runat="server" />
  <asp:DataGrid ID="gridProjectContacts" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundColumn DataField="contact_id" ItemStyle-CssClass="hide" HeaderStyle-CssClass="hide" />
      <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="chkProjContact" runat="server" /></ItemTemplate></asp:TemplateColumn>
      <asp:BoundColumn DataField="contact_name" HeaderText="Contact" />
      <asp:BoundColumn DataField="contact_role" HeaderText="Role" />
      <asp:BoundColumn DataField="clc_contact_name_display" ItemStyle-CssClass="hide" HeaderStyle-CssClass="hide" />
      <asp:BoundColumn DataField="EAID" ItemStyle-CssClass="hide" HeaderStyle-CssClass="hide" />
    </Columns>
  </asp:DataGrid>
  <asp:LinkButton ID="LnkAssignProjectContact" runat="server" Text="LnkAssignProjectContact" />
  <asp:ImageButton ID="btnDeleteAttendeeContact" runat="server" AlternateText="btnDeleteAttendeeContact" />
  <asp:HiddenField ID="HiddenFldChkDelete" runat="server" />
  <asp:HiddenField ID="hdnEventId" runat="server" />
  <asp:HiddenField ID="HiddenChkRept" runat="server" />
  <asp:HiddenField ID="hdnChkassignuser" runat="server" />
  <asp:HiddenField ID="hdnChkdeleteall" runat="server" />
  <asp:HiddenField ID="hdnuserid" runat="server" />
  <asp:HiddenField ID="hdndeleteEventothers" runat="server" />
  <asp:HiddenField ID="hdndeleteEvent" runat="server" />
  <asp:HiddenField ID="hdnchkflag" runat="server" />
  <asp:HiddenField ID="hdnSavedEvent_id" runat="server" />
  <asp:HiddenField ID="hdnRepeating" runat="server" />
  <asp:HiddenField ID="HiddenDeleteAttendee" runat="server" />
  <asp:HiddenField ID="hdnStoreDocPath" runat="server" />
  <asp:HiddenField ID="hdnBufferState" runat="server" />
  <asp:HiddenField ID="hdnAOMode" runat="server" />
  <asp:Panel ID="pnlCS" runat="server" />
  <asp:Button ID="cmdCancel" runat="server" Text="cmdCancel" />
  <asp:Button ID="cmdOne" runat="server" Text="cmdOne" />
  <asp:Button ID="cmdAll" runat="server" Text="cmdAll" />
  <div id="dvCopyDocPath" runat="server"></div>
  <asp:Label ID="Label1" runat="server" />
  <div id="pnlConver" runat="server"></div>
  <div id="pnlForHide" runat="server"></div>
  <asp:TextBox ID="txtDocPath" runat="server" />
  <asp:LinkButton ID="lnkClose" runat="server" Text="lnkClose" />
</form>
</body>
</html>
