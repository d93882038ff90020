<%@ Page Language="C#" AutoEventWireup="false" Inherits="LorleNia.Reports" %>
<%@ Register TagPrefix="uc" TagName="DateTimeRangeSelector" Src="~/DateTimeRangeSelector.ascx" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Reports</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script>
<script type="text/javascript">
  // Called by the script the page registers for a report the edition lacks.
  function js_FlavourAlert(level) { alert('This report is not available in the ' + document.getElementById('hdnFlavor').value + ' edition.'); }
</script>
</head>
<body>
<form id="form1" runat="server">
  <div id="divMessage"></div>
  <asp:Panel ID="pnlMain" runat="server">
    <asp:Label ID="Label1" runat="server" Text="Standard Reports" />
    <asp:TreeView ID="tvStandardReports" runat="server" />
    <asp:DataGrid ID="gridCustomReports" runat="server" AutoGenerateColumns="false" DataKeyField="report_id">
      <Columns>
        <asp:BoundColumn DataField="report_id" Visible="false" />
        <asp:BoundColumn DataField="output_format" Visible="false" />
        <asp:BoundColumn DataField="foundset_size" Visible="false" />
        <asp:BoundColumn DataField="foundset_use" Visible="false" />
        <asp:ButtonColumn CommandName="Select" DataTextField="name" />
        <asp:BoundColumn DataField="name" Visible="false" />
        <asp:ButtonColumn CommandName="Delete" Text="Delete" />
      </Columns>
    </asp:DataGrid>
    <asp:DropDownList ID="ddCustomReports" runat="server" AutoPostBack="true">
      <asp:ListItem Value="all" Text="All Reports" />
      <asp:ListItem Value="private" Text="My Reports" />
      <asp:ListItem Value="public" Text="Shared Reports" />
    </asp:DropDownList>
    <asp:Label ID="Label2" runat="server" />
    <asp:Label ID="lblReportName" runat="server" />
    <asp:TextBox ID="txtDescription" runat="server" TextMode="MultiLine" onchange="var x = new XMLHttpRequest(); x.open('POST', '../ReportAjax.ashx?operation=SAVEREPORTDESCRIPTION'); x.setRequestHeader('Content-Type', 'application/x-www-form-urlencoded'); x.send('txtDescription=' + encodeURIComponent(this.value)); document.getElementById('hiddenDescriptionOldValue').value = this.value;" />
    <asp:Image ID="imgPreview" runat="server" />
    <div id="divDisplayDetails" runat="server">
      <asp:Label ID="lblDisplayDetails" runat="server" />
    </div>
    <div id="divSortControls" runat="server">
      <asp:Label ID="lblSortBy" runat="server" Text="Sort By" />
      <asp:CheckBox ID="chkEmployee" runat="server" />
      <asp:Label ID="lblEmployee" runat="server" Text="Employee" />
      <asp:DropDownList ID="ddEmpRole" runat="server" />
      <asp:CheckBox ID="chkPageBreak" runat="server" Text="Page break" />
      <asp:CheckBox ID="chkServiceType" runat="server" />
      <asp:Label ID="lblServiceType" runat="server" Text="Service Type" />
      <asp:CheckBox ID="chkProject" runat="server" />
      <asp:Label ID="lblProject" runat="server" Text="Project" />
      <asp:DropDownList ID="ddProject" runat="server" />
      <asp:CheckBox ID="chkPhase" runat="server" />
      <asp:Label ID="lblPhase" runat="server" Text="Phase" />
      <asp:CheckBox ID="chkJobCode" runat="server" />
      <asp:Label ID="lblJobCode" runat="server" Text="Job Code" />
      <asp:CheckBox ID="chkExpenseType" runat="server" />
      <asp:Label ID="lblExpenseType" runat="server" Text="Expense Type" />
      <asp:Label ID="lblSortddOne" runat="server" Text="Sort" />
      <asp:DropDownList ID="firstSortDD" runat="server" />
      <asp:CheckBox ID="chkAddressToUse" runat="server" />
      <asp:Label ID="lblAddressToUse" runat="server" Text="Address To Use" />
      <asp:GridView ID="gridAddressToUse" runat="server" AutoGenerateColumns="false" ShowHeader="false">
        <Columns>
          <asp:TemplateField>
            <ItemTemplate>
              <asp:CheckBox ID="chked" runat="server" Checked='<%# Convert.ToBoolean(Eval("SortCheck")) %>' />
              <asp:Label ID="lblAddressToUse" runat="server" Text='<%# Eval("SortDesc") %>' />
            </ItemTemplate>
          </asp:TemplateField>
        </Columns>
      </asp:GridView>
      <asp:Label ID="lblDropDownOne" runat="server" />
      <asp:DropDownList ID="ddOne" runat="server" />
      <asp:Label ID="lblDropDownTwo" runat="server" />
      <asp:DropDownList ID="ddTwo" runat="server" />
    </div>
    <div id="divBottom" runat="server">
      <div id="div1" runat="server">
        <asp:Label ID="lblRecordsInclude" runat="server" />
        <asp:Label ID="lblAsOf" runat="server" Text="As Of" />
        <asp:TextBox ID="txtASOFDate" runat="server" />
        <asp:CheckBox ID="chkShowHide" runat="server" />
        <asp:Label ID="lblShowHide" runat="server" />
        <asp:Label ID="lblProjectStatus" runat="server" Text="Project Status" />
        <asp:DropDownList ID="ddProjectStatus" runat="server">
          <asp:ListItem Text="All" />
          <asp:ListItem Text="Active" />
          <asp:ListItem Text="InActive" />
        </asp:DropDownList>
        <asp:Label ID="lblDateRange" runat="server" Text="Date Range" />
        <uc:DateTimeRangeSelector ID="drsstart_date_ft" runat="server" />
        <asp:CheckBox ID="chkUseCurrentFoundSet" runat="server" Text="Use current found set" />
        <asp:Button ID="btnSearch" runat="server" Text="Search" />
        <asp:Label ID="lblRecordCount" runat="server" />
      </div>
      <div id="div2" runat="server">
        <asp:Label ID="lblOutputFormat" runat="server" Text="Output" />
        <asp:RadioButton ID="rdbPDF" runat="server" GroupName="OutputFormat" Text="PDF" />
        <asp:RadioButton ID="rdbRTF" runat="server" GroupName="OutputFormat" Text="RTF" />
        <asp:RadioButton ID="rdbExport" runat="server" GroupName="OutputFormat" Text="Export" />
        <asp:RadioButton ID="rdbViewer" runat="server" GroupName="OutputFormat" Text="Viewer" />
        <asp:Button ID="btnSaveReport" runat="server" Text="Save Report" OnClientClick="document.getElementById('pnlSaveCustomReport').style.display='block'; return false;" />
        <asp:Button ID="btnRunReport" runat="server" Text="Run Report" />
      </div>
    </div>
  </asp:Panel>
  <asp:HiddenField ID="hiddenDescriptionOldValue" runat="server" />
  <asp:Panel ID="pnlSaveCustomReport" runat="server" style="display:none">
    <asp:Label ID="lblCustomName" runat="server" Text="Name" />
    <asp:TextBox ID="txtCustomName" runat="server" />
    <asp:CheckBox ID="chkSharedReport" runat="server" Text="Shared" />
    <asp:Button ID="btnSaveCustomReport" runat="server" Text="Save" UseSubmitBehavior="false" OnClientClick="document.getElementById('hdnCustomReportName').value = document.getElementById('txtCustomName').value; document.getElementById('hdnFlagPublic').value = document.getElementById('chkSharedReport').checked ? '1' : '0';" />
    <asp:Button ID="btnCancelCustomReport" runat="server" Text="Cancel" OnClientClick="document.getElementById('pnlSaveCustomReport').style.display='none'; return false;" />
  </asp:Panel>
  <asp:HiddenField ID="hdnCustomReportName" runat="server" />
  <asp:HiddenField ID="hdnFlagPublic" runat="server" />
  <asp:HiddenField ID="VScrollPos" runat="server" />
  <asp:HiddenField ID="hdnRunReport" runat="server" />
  <asp:HiddenField ID="hdnSaveModify" runat="server" />
  <asp:HiddenField ID="hdnShowChkShared" runat="server" />
  <asp:Panel ID="crInfocontainer" runat="server" />
  <asp:HiddenField ID="AODateFormat" runat="server" />
</form>
</body>
</html>
