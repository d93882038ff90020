<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.Preference" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Preferences</title><style>.hide { display: none; }</style>
<script type="text/javascript">
  function expandUserLst() { var d = document.getElementById('usrdiv'); if (d) d.style.display = 'block'; }
</script>
</head>
<body>
<form id="form1" runat="server">
  <asp:ScriptManager ID="ScriptManagerStartup" runat="server" />
  <asp:Panel ID="pnlMain" runat="server">
    <asp:Panel ID="pnlLeft" runat="server">
      <div id="prefSystem" runat="server">System:
        <a href="SystemDefaults.aspx" target="ifPreference">Defaults</a>
        <a href="SystemFormats.aspx" target="ifPreference">Formats</a>
        <a href="SystemInvoiceLogos.aspx" target="ifPreference">Invoice Logos</a>
        <a href="SystemPrintSetup.aspx" target="ifPreference">Print Setup</a>
        <a href="SystemSMTPSetting.aspx" target="ifPreference">SMTP Settings</a>
        <a href="SystemBackup.aspx" target="ifPreference">Backup</a>
        <a href="Company.aspx" target="ifPreference">Company</a>
        <a href="RegisterInfo.aspx" target="ifPreference">Registration</a>
        <a href="../Company/frmlicense.aspx" target="ifPreference">License</a>
      </div>
      <div id="prefImport" runat="server"><a href="ImportTemplates.aspx" target="ifPreference">Import Templates</a></div>
      <div id="prefWorkGroups" runat="server">Workgroups:
        <a href="WorkGroupSecurity.aspx" target="ifPreference">Security</a>
        <a href="WorkGroupReports.aspx" target="ifPreference">Reports</a>
      </div>
      <div id="prefUsers" runat="server">Users:
        <div id="usrdiv" runat="server">
          <p id="p1" runat="server">
            <a href="UsersDetails.aspx" target="ifPreference">Details</a>
            <a href="UsersHR.aspx" target="ifPreference">HR</a>
            <a href="UsersTimeExpense.aspx" target="ifPreference">Time &amp; Expense</a>
            <a href="UsersOtherOptions.aspx" target="ifPreference">Other Options</a>
            <a href="UsersDashboards.aspx" target="ifPreference">Dashboards</a>
            <a href="UsersDashBoardsDefault.aspx" target="ifPreference">Dashboard Defaults</a>
            <a href="UsersQuickView.aspx" target="ifPreference">Quick View</a>
            <a href="pref_User_Sync.aspx" target="ifPreference">Sync</a>
          </p>
          <div id="userDefaults" runat="server"><a href="UsersDefaults.aspx" target="ifPreference">Defaults</a></div>
          <div id="userFormat" runat="server"><a href="UsersFormats.aspx" target="ifPreference">Formats</a></div>
          <div id="userSecurity" runat="server"><a href="UsersSecurity.aspx" target="ifPreference">Security</a></div>
          <div id="userReports" runat="server"><a href="UsersReports.aspx" target="ifPreference">Reports</a></div>
        </div>
      </div>
      <div id="prefContacts" runat="server">Contacts:
        <a href="ContactDefaults.aspx" target="ifPreference">Defaults</a>
        <a href="ContactFormats.aspx" target="ifPreference">Formats</a>
      </div>
      <div id="prefProjects" runat="server">Projects:
        <a href="ProjectDefaults.aspx" target="ifPreference">Defaults</a>
        <a href="ProjectRoles.aspx" target="ifPreference">Roles</a>
        <a href="ProjectSF330.aspx" target="ifPreference">SF330</a>
        <a href="ProjectSubmittals.aspx" target="ifPreference">Submittals</a>
        <a href="ProjectTasks.aspx?ID=1" target="ifPreference">Tasks</a>
        <a href="ProjectTeams.aspx" target="ifPreference">Teams</a>
        <a href="ProjectPhasesJobCodes.aspx?ID=1" target="ifPreference">Phases &amp; Job Codes</a>
        <a href="ProjectMiscellaneous.aspx" target="ifPreference">Miscellaneous</a>
      </div>
      <div id="prefRFP" runat="server">RFP:
        <a href="RFPDefaults.aspx" target="ifPreference">RFP Defaults</a>
        <a href="ProjectPhasesJobCodes.aspx?ID=2" target="ifPreference">Phases &amp; Job Codes</a>
        <a href="ProjectTasks.aspx?ID=2" target="ifPreference">Tasks</a>
      </div>
      <div id="prefDocuments" runat="server">Documents:
        <a href="DocumentsTemplate.aspx" target="ifPreference">Templates</a>
        <a href="DocumentsTypes.aspx" target="ifPreference">Types</a>
        <a href="DocumentsPaths.aspx" target="ifPreference">Paths</a>
      </div>
      <div id="prefBilling" runat="server">Billing:
        <a href="BillingDefaults.aspx" target="ifPreference">Defaults</a>
        <a href="BillingAccounting.aspx" target="ifPreference">Accounting</a>
        <a href="BillingIntegration.aspx" target="ifPreference">Integration</a>
        <a href="BillingLabels.aspx" target="ifPreference">Labels</a>
        <a href="BillingTax.aspx" target="ifPreference">Tax</a>
      </div>
      <div id="prefReports" runat="server">Reports:
        <a href="../Main/ReportCenter.aspx?LoadApp=CUSTOMINVOICE" target="ifPreference">Custom Invoices</a>
        <a href="../Main/ReportCenter.aspx?LoadApp=CUSTOMREPORT" target="ifPreference">Custom Reports</a>
      </div>
      <div id="prefWebAccess" runat="server"><a href="WebAccessURLs.aspx" target="ifPreference">Web Access URLs</a></div>
      <div id="prefUtility" runat="server">Utility:
        <a href="Maintenance.aspx" target="ifPreference">Maintenance</a>
        <a href="ArchiveRestore.aspx" target="ifPreference">Archive/Restore</a>
      </div>
    </asp:Panel>
    <asp:Panel ID="pnlContainer" runat="server">
      <iframe id="ifPreference" name="ifPreference" runat="server" src="UsersDetails.aspx"></iframe>
    </asp:Panel>
  </asp:Panel>
  <asp:Panel ID="pnlBottom" runat="server">
    <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
    <asp:LinkButton ID="lnk_prev" runat="server" Text="Previous" />
    <asp:LinkButton ID="lnk_next" runat="server" Text="Next" />
  </asp:Panel>
  <asp:HiddenField ID="hdnAOMode" runat="server" />
</form>
</body>
</html>
