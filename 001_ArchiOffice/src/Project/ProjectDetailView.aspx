<%@ Page Language="C#" AutoEventWireup="false" EnableEventValidation="false" Inherits="ArchiOffice.ProjectDetails" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>ProjectDetails</title></head>
<body>
<form id="Project_Detail" runat="server">
  <asp:ScriptManager ID="ScriptManager1" runat="server" />
  <asp:Panel ID="pnlMain" runat="server" />
  <asp:Panel ID="pnlBottom" runat="server" />
  <asp:TextBox ID="txtprojectname" runat="server" />
  <asp:CheckBox ID="chkActive" runat="server" />
  <asp:LinkButton ID="lnkPrint" runat="server" Text="lnkPrint" />
  <asp:LinkButton ID="lnknew" runat="server" Text="lnknew" />
  <asp:LinkButton ID="lnkDuplicate" runat="server" Text="lnkDuplicate" OnClientClick="return fpDuplicateProject();" />
  <asp:LinkButton ID="lnk_deleteProject" runat="server" Text="Delete project" />
  <asp:LinkButton ID="lnkcmd_mylist" runat="server" Text="lnkcmd_mylist" />
  <asp:LinkButton ID="lnklist" runat="server" Text="lnklist" />
  <asp:LinkButton ID="lnkfind" runat="server" Text="lnkfind" />
  <asp:LinkButton ID="lnkrefind" runat="server" Text="lnkrefind" />
  <asp:Panel ID="pnlTabBox" runat="server" />
  <asp:Panel ID="Tabs" runat="server" />
  <asp:Panel ID="detailstab" runat="server" onclick="show_Page('ProjectDetails.aspx','detailstab')">Details</asp:Panel>
  <asp:Panel ID="generalTab" runat="server" onclick="show_Page('ProjectGeneral.aspx','generalTab')">General</asp:Panel>
  <asp:Panel ID="logsTab" runat="server" onclick="show_Page('ProjectLogs.aspx','logsTab')">Logs</asp:Panel>
  <asp:Panel ID="documentsTab" runat="server" onclick="show_Page('ProjectDocuments.aspx','documentsTab')">Documents</asp:Panel>
  <asp:Panel ID="eventsTab" runat="server" onclick="show_Page('ProjectEvents.aspx','eventsTab')">Events</asp:Panel>
  <asp:Panel ID="checklistsTab" runat="server" onclick="show_Page('ProjectCheckLists.aspx','checklistsTab')">Checklists</asp:Panel>
  <asp:Panel ID="slipstab" runat="server" onclick="show_Page('ProjectSlips.aspx','slipstab')">Slips</asp:Panel>
  <asp:Panel ID="billingTab" runat="server" onclick="show_Page('../Billing/ProjectBilling.aspx','billingTab')">Billing</asp:Panel>
  <asp:Panel ID="panel_details" runat="server"><iframe id="tabFrame" name="tabFrame"></iframe></asp:Panel>
  <asp:Label ID="lblcurrent" runat="server" />
  <asp:Label ID="lblresult" runat="server" />
  <asp:HiddenField ID="hdnTabName" runat="server" />
  <asp:HiddenField ID="hdnTabCount" runat="server" />
  <asp:HiddenField ID="hdnProjectName" runat="server" />
  <asp:HiddenField ID="hdnProjectNumber" runat="server" />
  <asp:HiddenField ID="hdnCanCreatProj" runat="server" />
  <asp:HiddenField ID="hdnCanDupeProj" runat="server" />
  <asp:HiddenField ID="hdnSlipsView" runat="server" />
  <asp:HiddenField ID="hdnSlipsViewHrs" runat="server" />
  <asp:HiddenField ID="hdnCanDeletePro" runat="server" />
  <asp:HiddenField ID="hdncurrentID" runat="server" />
  <asp:HiddenField ID="hdnIDcollection" runat="server" />
  <asp:HiddenField ID="hdnFromInvoice" runat="server" />
  <asp:HiddenField ID="hdnlogsTab" runat="server" />
  <asp:HiddenField ID="hdnBillinTab" runat="server" />
  <asp:HiddenField ID="hdnAOMode" runat="server" />
  <asp:TextBox ID="txtNewProjectNumber" runat="server" />
  <asp:LinkButton ID="lnkCreateDuplicateProject" runat="server" Text="Create duplicate" OnClientClick="__doPostBack('lnkCreateDuplicateProject', document.getElementById('txtNewProjectNumber').value); return false;" />
  <asp:Label ID="lblWarning" runat="server" />
  <script>
    // Opens a tab's page in the frame and keeps the tab's name (the tabs post back nothing).
    function show_Page(url, tab) { document.getElementById('hdnTabName').value = tab; document.getElementById('tabFrame').src = url; }
    // Duplicate: the copy's number box gets the next project number (none for an internal project).
    function fpDuplicateProject() {
      var x = new XMLHttpRequest();
      x.open('GET', '../AOAjax.ashx?CustomCall=GetNewProjectNumber&ProjectNumber=' + encodeURIComponent(document.getElementById('hdnProjectNumber').value), true);
      x.onload = function () { var box = document.getElementById('txtNewProjectNumber'); box.value = x.responseText; box.focus(); };
      x.send();
      return false;
    }
    function AlertProjectNotDelete() { alert('This project has time slips, transactions or invoices and cannot be deleted.'); }
  </script>
</form>
</body>
</html>
