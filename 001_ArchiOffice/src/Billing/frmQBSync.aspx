<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.frmQBSync" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>frmQBSync</title><style>.hide { display: none; }</style>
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
  // A Send or Get link: the helper is told what to send or get (the link's name), the connection and the user.
  function fpQBSync(link) {
    return fpLaunchSyncHelper(link.id.replace(/^lnk/, '') + '?' + fpValue('hdnConnection') + '~' + fpValue('hdnLoggedUser'), 'QBSync');
  }
</script></head>
<body>
<form id="form1" runat="server">
  <asp:Label ID="lblSmartMatch" runat="server" />
  <asp:Label ID="lblSyncSet" runat="server" />
  <asp:LinkButton ID="lnkEmpSend" runat="server" Text="lnkEmpSend" OnClientClick="return fpQBSync(this);" />
  <asp:LinkButton ID="lnkVendSet" runat="server" Text="lnkVendSet" />
  <asp:LinkButton ID="lnkClientsSend" runat="server" Text="lnkClientsSend" OnClientClick="return fpQBSync(this);" />
  <asp:LinkButton ID="lnkProjectsSend" runat="server" Text="lnkProjectsSend" OnClientClick="return fpQBSync(this);" />
  <asp:LinkButton ID="lnkJobCodesSend" runat="server" Text="lnkJobCodesSend" OnClientClick="return fpQBSync(this);" />
  <asp:LinkButton ID="lnkAccountCodesSend" runat="server" Text="lnkAccountCodesSend" OnClientClick="return fpQBSync(this);" />
  <asp:LinkButton ID="lnkTimeEntriesSend" runat="server" Text="lnkTimeEntriesSend" OnClientClick="return fpQBSync(this);" />
  <asp:LinkButton ID="lnkInvoicesSend" runat="server" Text="lnkInvoicesSend" OnClientClick="return fpQBSync(this);" />
  <asp:LinkButton ID="lnkPaymentSend" runat="server" Text="lnkPaymentSend" OnClientClick="return fpQBSync(this);" />
  <asp:LinkButton ID="lnkSendAll" runat="server" Text="lnkSendAll" OnClientClick="return fpQBSync(this);" />
  <asp:LinkButton ID="lnkEmpGet" runat="server" Text="lnkEmpGet" OnClientClick="return fpQBSync(this);" />
  <asp:LinkButton ID="lnkVendGet" runat="server" Text="lnkVendGet" OnClientClick="return fpQBSync(this);" />
  <asp:LinkButton ID="lnkClientsGet" runat="server" Text="lnkClientsGet" OnClientClick="return fpQBSync(this);" />
  <asp:LinkButton ID="lnkProjectsGet" runat="server" Text="lnkProjectsGet" OnClientClick="return fpQBSync(this);" />
  <asp:LinkButton ID="lnkJobCodesGet" runat="server" Text="lnkJobCodesGet" OnClientClick="return fpQBSync(this);" />
  <asp:LinkButton ID="lnkAccountCodesGet" runat="server" Text="lnkAccountCodesGet" OnClientClick="return fpQBSync(this);" />
  <asp:LinkButton ID="lnkTimeEntriesGet" runat="server" Text="lnkTimeEntriesGet" OnClientClick="return fpQBSync(this);" />
  <asp:LinkButton ID="lnkExpenseEntriesGet" runat="server" Text="lnkExpenseEntriesGet" OnClientClick="return fpQBSync(this);" />
  <asp:LinkButton ID="lnkInvoicesGet" runat="server" Text="lnkInvoicesGet" OnClientClick="return fpQBSync(this);" />
  <asp:LinkButton ID="lnkPaymentGet" runat="server" Text="lnkPaymentGet" OnClientClick="return fpQBSync(this);" />
  <asp:LinkButton ID="lnkGetAll" runat="server" Text="lnkGetAll" OnClientClick="return fpQBSync(this);" />
  <a id="lnkGethelp" runat="server" href="#">lnkGethelp</a>
  <asp:HiddenField ID="hdnConnection" runat="server" />
  <asp:HiddenField ID="hdnLoggedUser" runat="server" />
</form>
</body>
</html>
