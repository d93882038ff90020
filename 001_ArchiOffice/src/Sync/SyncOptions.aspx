<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.SyncOptions" %>
<%@ Register TagPrefix="ao" Namespace="ArchiOffice" Assembly="ArchiOffice" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>SyncOptions</title>
<script type="text/javascript">
  // The sync helper runs on the user's machine by Java Web Start: the server writes the user's launch file
  // (GenerateJnlp: the "~"-joined arguments, the mode, the program's address), then the browser opens it.
  function fpLaunchSyncHelper(magic, mode) {
    var base = location.href.replace(/\/(Sync|Billing)\/[^\/]*$/, '/');
    var x = new XMLHttpRequest();
    x.open('GET', '../AOAjax.ashx?CustomCall=GenerateJnlp&MagicString=' + encodeURIComponent(magic) + '&Mode=' + mode + '&BaseURL=' + encodeURIComponent(base), true);
    x.onload = function () { location.href = '../Sync/JavaWebStart/Temp/SyncHelperApp_' + document.getElementById(document.getElementById('hdnUserId') ? 'hdnUserId' : 'hdnLoggedUser').value + '.jnlp'; };
    x.send();
    return false;
  }
  function fpValue(id) { return decodeURIComponent(document.getElementById(id).value.replace(/\+/g, ' ')); }
  // Sync now: the connection, the user, what to do and what to sync.
  function fpSyncNow() {
    var on = function (id) { return document.getElementById(id) && document.getElementById(id).checked ? '1' : '0'; };
    return fpLaunchSyncHelper([fpValue('hdnhdnArchiOfficeConnection'), fpValue('hdnUserId'), fpValue('hdnaction'), fpValue('hdnactionID'), fpValue('hdncontext'),
      fpValue('hdnistwoway'), on('chkcontacts'), on('chkemails'), on('chkevents')].join('~'), 'Sync');
  }
</script></head>
<body>
<form id="syncoptions" runat="server">
  <asp:Panel ID="pnlsyncchkoptions" runat="server"></asp:Panel>
  <asp:Label ID="lbl1" runat="server" />
  <asp:CheckBox ID="chkcontacts" runat="server" />
  <asp:Label ID="Label1" runat="server" />
  <asp:CheckBox ID="chkemails" runat="server" />
  <asp:Label ID="Label2" runat="server" />
  <asp:CheckBox ID="chkevents" runat="server" />
  <a href="#" onclick="return fpSyncNow();">Sync now</a>
  <asp:Panel ID="pnlsyncmsg" runat="server"></asp:Panel>
  <asp:HiddenField ID="hdnissyncenable" runat="server" />
  <asp:HiddenField ID="hdnhdnArchiOfficeConnection" runat="server" />
  <asp:HiddenField ID="hdnUserId" runat="server" />
  <asp:HiddenField ID="hdnaction" runat="server" />
  <asp:HiddenField ID="hdnactionID" runat="server" />
  <asp:HiddenField ID="hdncontext" runat="server" />
  <asp:HiddenField ID="hdnistwoway" runat="server" />
  <asp:HiddenField ID="hndServerTimeInfo" runat="server" />
  <asp:HiddenField ID="hdnLoggedUser" runat="server" />
  <asp:HiddenField ID="hdnexports" runat="server" />
  <asp:HiddenField ID="hdnattachments_contact" runat="server" />
  <asp:HiddenField ID="hdnattachments_event" runat="server" />
  <asp:HiddenField ID="hdnattachments_email" runat="server" />
  <asp:HiddenField ID="hdnappPath" runat="server" />
  <asp:HiddenField ID="hdncontactSyncID" runat="server" />
  <asp:HiddenField ID="hdneventSyncID" runat="server" />
  <asp:HiddenField ID="hdnmailSyncID" runat="server" />
  <asp:HiddenField ID="hdnapp" runat="server" />
  <asp:HiddenField ID="hdncontact" runat="server" />
  <asp:HiddenField ID="hdnevent" runat="server" />
  <asp:HiddenField ID="hdnemail" runat="server" />
  <asp:HiddenField ID="hdntask" runat="server" />
  <asp:HiddenField ID="hdnpost" runat="server" />
  <asp:HiddenField ID="hdnnote" runat="server" />
  <asp:HiddenField ID="hdndeleted" runat="server" />
  <asp:HiddenField ID="hdnLastSyncContacts" runat="server" />
  <asp:HiddenField ID="hdnLastSyncEvents" runat="server" />
  <asp:HiddenField ID="hdnLastSyncEmails" runat="server" />
  <asp:HiddenField ID="hdnContactSyncApp" runat="server" />
  <asp:HiddenField ID="hdnEventSyncApp" runat="server" />
  <asp:HiddenField ID="hdnEmailSyncApp" runat="server" />
  <asp:HiddenField ID="hdnSyncFolder" runat="server" />
  <asp:HiddenField ID="hdnFlagUploadAttachments" runat="server" />
  <asp:HiddenField ID="hdnSyncUtilityMDT" runat="server" />
  <asp:HiddenField ID="hdnAutoArchiveMails" runat="server" />
</form>
</body>
</html>
