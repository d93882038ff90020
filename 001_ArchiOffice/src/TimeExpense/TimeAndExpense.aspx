<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.TimeAndExpense" %>
<!DOCTYPE html>
<%-- The time and expense frame: tabs for the timesheet (Time.aspx), the expense log
     (Expense.aspx), one slip (TEDetail.aspx) and the filter (TEFilter.aspx); the chosen tab's page
     shows in iframeTE. pagename holds the tab to show first; TEID the slip opened by ?id=. --%>
<html>
<head id="Head1" runat="server"><title>Time and Expense</title>
<script type="text/javascript">
  var pages = { time: 'Time', expense: 'Expense', tedetail: 'TEDetail', tefilter: 'TEFilter' };
  function showTab(name) {
    var page = pages[(name || 'time').toLowerCase()] || 'Time';
    var id = document.getElementById('TEID').value;
    document.getElementById('pagename').value = page;
    document.getElementById('iframeTE').src = page + '.aspx' + (page == 'TEDetail' && id ? '?SlipID=' + encodeURIComponent(id) : '');
    return false;
  }
  window.onload = function () { showTab(document.getElementById('pagename').value); };
</script>
</head>
<body>
<form id="form1" runat="server">
  <asp:Panel ID="pnlMain" runat="server">
    <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" OnClientClick="window.frames[0].print(); return false;" />
    <asp:Panel ID="divUpdateGroup" runat="server">
      <asp:LinkButton ID="Linkduplicate" runat="server" Text="Duplicate" />
      <asp:LinkButton ID="lnkdelete" runat="server" Text="Delete" />
    </asp:Panel>
    <asp:LinkButton ID="lnkcmd_mylist" runat="server" Text="My list" OnClientClick="location.href='TEList.aspx?Page=Time'; return false;" />
    <asp:LinkButton ID="lnkfind" runat="server" Text="Find" OnClientClick="location.href='../Search/TimeSearch.aspx'; return false;" />
    <asp:LinkButton ID="lnkrefind" runat="server" Text="Refind" OnClientClick="location.href='../Search/TimeSearch.aspx'; return false;" />
  </asp:Panel>
  <asp:Panel ID="pnlTabBox" runat="server">
    <asp:Panel ID="Time" runat="server"><a href="#" onclick="return showTab('Time');">Time</a></asp:Panel>
    <asp:Panel ID="Expense" runat="server"><a href="#" onclick="return showTab('Expense');">Expense</a></asp:Panel>
    <asp:Panel ID="TEDetail" runat="server"><a href="#" onclick="return showTab('TEDetail');">Detail</a></asp:Panel>
    <asp:Panel ID="TEFilter" runat="server"><a href="#" onclick="return showTab('TEFilter');">Filter</a></asp:Panel>
  </asp:Panel>
  <asp:HiddenField ID="TEID" runat="server" />
  <asp:Panel ID="panel_details" runat="server">
    <iframe id="iframeTE" runat="server" width="100%" height="700"></iframe>
  </asp:Panel>
  <asp:HiddenField ID="hdnsec" runat="server" />
  <asp:HiddenField ID="pagename" runat="server" />
  <asp:HiddenField ID="hdnloginusrid" runat="server" />
  <asp:HiddenField ID="hdnsource" runat="server" />
  <asp:HiddenField ID="projctnamedisplayFormat" runat="server" />
  <asp:HiddenField ID="hdnFlavour" runat="server" />
  <asp:HiddenField ID="hdnAOMode" runat="server" />
</form>
</body>
</html>
