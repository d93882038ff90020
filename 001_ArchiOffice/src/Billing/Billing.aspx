<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.Billing" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Billing</title><style>.hide { display: none; }</style><script>function gf_SelectTab(t){ var ps=document.querySelectorAll("div[id$=Tab]"); for (var i=0;i<ps.length;i++) ps[i].style.display = ps[i]==t ? "" : "none"; }</script></head>
<body>
<form id="form1" runat="server">
  <%-- The code registers scripts through ScriptManager, which under Mono needs one on the page. --%>
  <asp:ScriptManager ID="ScriptManagerStartup" runat="server" />
  <asp:Panel ID="pnlMain" runat="server" />
  <asp:LinkButton ID="lnkPrint" runat="server" Text="lnkPrint" />
  <asp:LinkButton ID="lnkcmd_mylist" runat="server" Text="lnkcmd_mylist" />
  <a href="frmQBSync.aspx">QuickBooks sync</a>
  <asp:Panel ID="pnlTabBox" runat="server" />
  <asp:Panel ID="projectsTab" runat="server"><iframe src="Billing_Projects.aspx" id="frmProjects"></iframe></asp:Panel>
  <asp:Panel ID="outstandingTab" runat="server"><iframe src="Billing_Outstanding.aspx" id="frmOutstanding"></iframe></asp:Panel>
  <asp:Panel ID="draftsTab" runat="server"><iframe src="Billing_Drafts.aspx" id="frmDrafts"></iframe></asp:Panel>
  <asp:Panel ID="historyTab" runat="server"><iframe src="Billing_History.aspx" id="frmHistory"></iframe></asp:Panel>
  <asp:Panel ID="panel_details" runat="server" />
  <asp:HiddenField ID="hdnTabName" runat="server" />
  <asp:HiddenField ID="hdnTabCount" runat="server" />
</form>
</body>
</html>
