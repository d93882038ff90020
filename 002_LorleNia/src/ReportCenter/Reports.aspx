<%@ Page Language="C#" AutoEventWireup="false" Inherits="LorleNia.Reports" %>
<%@ Register TagPrefix="uc" TagName="DateTimeRangeSelector" Src="~/DateTimeRangeSelector.ascx" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Reports</title></head>
<body>
<form id="form1" runat="server">
  <asp:Panel ID="pnlMain" runat="server" />
  <asp:Label ID="Label1" runat="server" />
  <asp:TreeView ID="tvStandardReports" runat="server" />
  <asp:DataGrid ID="gridCustomReports" runat="server" />
  <asp:DropDownList ID="ddCustomReports" runat="server" />
  <asp:Label ID="Label2" runat="server" />
  <asp:Label ID="lblReportName" runat="server" />
  <asp:TextBox ID="txtDescription" runat="server" />
  <asp:Image ID="imgPreview" runat="server" />
  <div id="divDisplayDetails" runat="server"></div>
  <asp:Label ID="lblDisplayDetails" runat="server" />
  <div id="divSortControls" runat="server"></div>
  <asp:Label ID="lblSortBy" runat="server" />
  <asp:CheckBox ID="chkEmployee" runat="server" />
  <asp:Label ID="lblEmployee" runat="server" />
  <asp:DropDownList ID="ddEmpRole" runat="server" />
  <asp:CheckBox ID="chkPageBreak" runat="server" />
  <asp:CheckBox ID="chkServiceType" runat="server" />
  <asp:Label ID="lblServiceType" runat="server" />
  <asp:CheckBox ID="chkProject" runat="server" />
  <asp:Label ID="lblProject" runat="server" />
  <asp:DropDownList ID="ddProject" runat="server" />
  <asp:CheckBox ID="chkPhase" runat="server" />
  <asp:Label ID="lblPhase" runat="server" />
  <asp:CheckBox ID="chkJobCode" runat="server" />
  <asp:Label ID="lblJobCode" runat="server" />
  <asp:CheckBox ID="chkExpenseType" runat="server" />
  <asp:Label ID="lblExpenseType" runat="server" />
  <asp:Label ID="lblSortddOne" runat="server" />
  <asp:DropDownList ID="firstSortDD" runat="server" />
  <asp:CheckBox ID="chkAddressToUse" runat="server" />
  <asp:Label ID="lblAddressToUse" runat="server" />
  <asp:GridView ID="gridAddressToUse" runat="server" />
  <asp:Label ID="lblDropDownOne" runat="server" />
  <asp:DropDownList ID="ddOne" runat="server" />
  <asp:Label ID="lblDropDownTwo" runat="server" />
  <asp:DropDownList ID="ddTwo" runat="server" />
  <div id="divBottom" runat="server"></div>
  <div id="div1" runat="server"></div>
  <asp:Label ID="lblRecordsInclude" runat="server" />
  <asp:Label ID="lblAsOf" runat="server" />
  <asp:TextBox ID="txtASOFDate" runat="server" />
  <asp:CheckBox ID="chkShowHide" runat="server" />
  <asp:Label ID="lblShowHide" runat="server" />
  <asp:Label ID="lblProjectStatus" runat="server" />
  <asp:DropDownList ID="ddProjectStatus" runat="server" />
  <asp:Label ID="lblDateRange" runat="server" />
  <uc:DateTimeRangeSelector ID="drsstart_date_ft" runat="server" />
  <asp:CheckBox ID="chkUseCurrentFoundSet" runat="server" />
  <asp:Button ID="btnSearch" runat="server" />
  <asp:Label ID="lblRecordCount" runat="server" />
  <div id="div2" runat="server"></div>
  <asp:Label ID="lblOutputFormat" runat="server" />
  <asp:RadioButton ID="rdbPDF" runat="server" />
  <asp:RadioButton ID="rdbRTF" runat="server" />
  <asp:RadioButton ID="rdbExport" runat="server" />
  <asp:RadioButton ID="rdbViewer" runat="server" />
  <asp:Button ID="btnSaveReport" runat="server" />
  <asp:Button ID="btnRunReport" runat="server" />
  <asp:HiddenField ID="hiddenDescriptionOldValue" runat="server" />
  <asp:Panel ID="pnlSaveCustomReport" runat="server" />
  <asp:Label ID="lblCustomName" runat="server" />
  <asp:TextBox ID="txtCustomName" runat="server" />
  <asp:CheckBox ID="chkSharedReport" runat="server" />
  <asp:Button ID="btnSaveCustomReport" runat="server" />
  <asp:Button ID="btnCancelCustomReport" runat="server" />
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
