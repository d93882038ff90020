<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.calenderslip" %>
<!DOCTYPE html>
<%-- Time slips from a calendar event (opened by the event's "Create slip" link with
     ?arguments=<project id>,<event id>[,True]): the phase and job code to use, and with True the team
     member; OK writes one slip per attendee (or for the member) and closes the window. --%>
<html>
<head runat="server"><title>Create Slip</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script></head>
<body>
<form id="form1" runat="server">
  <asp:Label ID="Label3" runat="server" Text="Please select a Project Phase and Code to be used on the Time Sheet" />
  <asp:Label ID="lblTM" runat="server" Text="Team member" style="display:none" />
  <asp:DropDownList ID="ddTeamMembers" runat="server" style="display:none" />
  <asp:Label ID="Label1" runat="server" Text="Phase" />
  <asp:TextBox ID="txt_projectphase" runat="server" />
  <asp:Label ID="Label2" runat="server" Text="Code" />
  <asp:TextBox ID="txt_jobcode" runat="server" />
  <asp:HiddenField ID="Hidden_jobcode" runat="server" />
  <asp:HiddenField ID="Hidden_projectphase" runat="server" />
  <asp:HiddenField ID="Hidden_Project_id" runat="server" />
  <asp:ImageButton ID="cmdOk" runat="server" AlternateText="OK" />
  <asp:LinkButton ID="LnkOk" runat="server" Text="OK" />
  <asp:ImageButton ID="cmdClose" runat="server" AlternateText="Close" />
  <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
</form>
<script type="text/javascript">
  teTypeAhead('txt_projectphase', function (id) { document.getElementById('Hidden_projectphase').value = id; }, 'Project_Phase_ajax', teValueOf('Hidden_Project_id'));
  teTypeAhead('txt_jobcode', function (id) { document.getElementById('Hidden_jobcode').value = id; }, 'ProjectJob_Code_ajax', teValueOf('Hidden_projectphase'));
</script>
</body>
</html>
