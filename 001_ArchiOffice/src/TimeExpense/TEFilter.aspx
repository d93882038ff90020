<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.TEFilter" %>
<%@ Register TagPrefix="uc" TagName="DateTimeRangeSelector" Src="~/DateTimeRangeSelector.ascx" %>
<!DOCTYPE html>
<%-- The slip filter (TimeAndExpense.aspx's Filter tab): slips by date range, project, phase, job
     code, status, type and employee, with totals and the actions on the filtered slips. --%>
<html>
<head runat="server"><title>Time and Expense Filter</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script>
<style>.dialog { display: none; }</style>
</head>
<body>
<form id="form1" runat="server">
  Project # <asp:DropDownList ID="ddProject" runat="server" AutoPostBack="true" />
  Project <asp:DropDownList ID="ddProjectName" runat="server" AutoPostBack="true" />
  Phase <asp:DropDownList ID="ddProjectPhase" runat="server" AutoPostBack="true" />
  Job code <asp:DropDownList ID="ddProjectJobcode" runat="server" AutoPostBack="true" />
  Status <asp:DropDownList ID="ddStatus" runat="server" AutoPostBack="true" />
  Type <asp:DropDownList ID="ddType" runat="server" AutoPostBack="true" />
  Employee <asp:DropDownList ID="ddEmployee" runat="server" AutoPostBack="true" />
  Dates <uc:DateTimeRangeSelector ID="drSlipsDate" runat="server" />
  Rows <asp:DropDownList ID="ddlrowsno" runat="server" AutoPostBack="true">
    <asp:ListItem Value="25" /><asp:ListItem Value="50" /><asp:ListItem Value="100" />
  </asp:DropDownList>
  <asp:LinkButton ID="lnkBill" runat="server" Text="Mark as billed" />
  <asp:LinkButton ID="lnkUnBill" runat="server" Text="Unbill" />
  <asp:LinkButton ID="lnkApprove" runat="server" Text="Approve" />
  <asp:LinkButton ID="lnkUnApprove" runat="server" Text="Unapprove" />
  <asp:GridView ID="gridTimeExpense" runat="server" AutoGenerateColumns="false" AllowSorting="true" AllowPaging="true" DataKeyNames="time_expense_id">
    <PagerSettings Visible="false" />
    <Columns>
      <asp:BoundField DataField="clc_display_receipt_attached" HeaderText="Receipt" />
      <asp:TemplateField>
        <ItemTemplate>
          <asp:Image ID="ImgAttach" runat="server" />
          <input type="radio" name="pickSlip" onclick="lf_pickSlip('<%# Eval("time_expense_id") %>', '<%# Eval("project_id") %>', '<%# Eval("phase_id") %>')" />
          <img src='<%# Eval("completion_image") %>' alt='<%# Eval("completion_image") %>' />
        </ItemTemplate>
      </asp:TemplateField>
      <asp:BoundField DataField="slip_date" HeaderText="Date" SortExpression="slip_date" DataFormatString="{0:d}" />
      <asp:BoundField DataField="project_number" HeaderText="Project #" SortExpression="project_number" />
      <asp:BoundField DataField="project_name" HeaderText="Project" SortExpression="project_name" />
      <asp:BoundField DataField="phase_name" HeaderText="Phase" SortExpression="phase_name" />
      <asp:BoundField DataField="job_code_name" HeaderText="Job code" SortExpression="job_code_name" />
      <asp:BoundField DataField="description" HeaderText="Description" SortExpression="description" />
      <asp:BoundField DataField="user_name" HeaderText="Employee" SortExpression="user_name" />
      <asp:BoundField DataField="hours" HeaderText="Hours" SortExpression="hours" DataFormatString="{0:0.00}" />
      <asp:BoundField DataField="bill_rate" HeaderText="Rate" SortExpression="bill_rate" DataFormatString="{0:0.00}" />
      <asp:BoundField DataField="total" HeaderText="Ext" SortExpression="total" DataFormatString="{0:0.00}" />
    </Columns>
  </asp:GridView>
  <asp:Repeater ID="rptPager" runat="server">
    <ItemTemplate><asp:LinkButton ID="LnkPage" runat="server" Text='<%# Eval("Text") %>' CommandArgument='<%# Eval("Value") %>' OnClick="Page_Changed" /></ItemTemplate>
  </asp:Repeater>
  <asp:Label ID="lblhours" runat="server" Text="Hours" /> <asp:TextBox ID="txthours" runat="server" />
  <asp:Label ID="lblTime" runat="server" Text="Time" /> <asp:TextBox ID="txttime" runat="server" />
  <asp:Label ID="lblExpense" runat="server" Text="Expense" /> <asp:TextBox ID="txtexpense" runat="server" />
  <div id="divbilled" class="dialog">
    <asp:Label ID="lbInvoiceMsg" runat="server" />
    <asp:DropDownList ID="ddlInvoices" runat="server" />
    <asp:Button ID="btnMarkBilled" runat="server" Text="Mark billed" />
    <asp:Button ID="btnCancelBilled" runat="server" Text="Cancel" OnClientClick="document.getElementById('divbilled').style.display='none'; return false;" />
  </div>
  <asp:Label ID="Label3" runat="server" />
  <asp:Label ID="Label8" runat="server" />
  <asp:Label ID="Label9" runat="server" />
  <asp:Label ID="Label11" runat="server" />
  <asp:Label ID="Label4" runat="server" />
  <asp:Label ID="Label6" runat="server" />
  <asp:Label ID="Label5" runat="server" />
  <asp:HiddenField ID="hdnsec" runat="server" />
  <asp:HiddenField ID="hdnUserID" runat="server" />
  <asp:HiddenField ID="hdnProjectID" runat="server" />
  <asp:HiddenField ID="hdnPhaseID" runat="server" />
  <asp:HiddenField ID="teselectedid" runat="server" />
  <asp:HiddenField ID="newProjectID" runat="server" />
  <asp:HiddenField ID="hndslipCount" runat="server" />
  <div id="divChangeProject" class="dialog">
    <asp:Label ID="lblMsg" runat="server" />
    <asp:DropDownList ID="ddlProject" runat="server" />
    <asp:Button ID="btnUpdateProject" runat="server" Text="Update" />
    <asp:Button ID="Button4" runat="server" Text="Cancel" OnClientClick="document.getElementById('divChangeProject').style.display='none'; return false;" />
  </div>
  <div id="divChangePhJb" class="dialog">
    <asp:Label ID="lblphjbMsg" runat="server" />
    <asp:Label ID="lbltxt" runat="server" Text="Phase" />
    <asp:TextBox ID="txtPhase" runat="server" />
    <asp:HiddenField ID="newPhaseID" runat="server" />
    <asp:Label ID="Label7" runat="server" Text="Job code" />
    <asp:TextBox ID="txtjobCode" runat="server" />
    <asp:HiddenField ID="newJobCode" runat="server" />
    <asp:HiddenField ID="hdnoptionChose" runat="server" />
    <asp:Button ID="btnUpdatePhJb" runat="server" Text="Update" />
    <asp:Button ID="Button3" runat="server" Text="Cancel" OnClientClick="document.getElementById('divChangePhJb').style.display='none'; return false;" />
  </div>
  <asp:Label ID="lbleditcostrate" runat="server" />
  <asp:TextBox ID="txtCostRate" runat="server" />
  <asp:HiddenField ID="HiddenField1" runat="server" />
  <asp:Button ID="btnUpdateCoseRate" runat="server" Text="Update" />
  <asp:Button ID="Button6" runat="server" Text="Cancel" />
  <asp:Label ID="Label10" runat="server" />
  <asp:DropDownList ID="ddlchargestatus" runat="server" />
  <asp:Button ID="btnUpdateUpdateChrgStatus" runat="server" Text="Update" />
  <asp:Button ID="Button9" runat="server" Text="Cancel" />
  <asp:LinkButton ID="lnkProject" runat="server" Text="Change project" />
  <asp:LinkButton ID="lnkPahse" runat="server" Text="Change phase" OnClientClick="return lf_changePhaseJobCode('1');" />
  <asp:LinkButton ID="lnkJobCode" runat="server" Text="Change job code" OnClientClick="return lf_changePhaseJobCode('2');" />
  <asp:LinkButton ID="lnkBoth" runat="server" Text="Change phase and job code" OnClientClick="return lf_changePhaseJobCode('0');" />
  <asp:LinkButton ID="lnkBillRate" runat="server" Text="Update bill rate" />
  <asp:LinkButton ID="lnkCostRate" runat="server" Text="Update cost rate" />
  <asp:LinkButton ID="lnkChrgStatus" runat="server" Text="Update charge status" />
  <asp:LinkButton ID="lnkReimb" runat="server" Text="Client reimbursable" />
  <asp:LinkButton ID="lnkNonReimb" runat="server" Text="Client non-reimbursable" />
  <asp:LinkButton ID="lnkEmpReimb" runat="server" Text="Employee reimbursable" />
  <asp:LinkButton ID="lnkEmpNonReimb" runat="server" Text="Employee non-reimbursable" />
  <asp:LinkButton ID="lnkEmpPaidOut" runat="server" Text="Employee paid out" />
  <asp:LinkButton ID="lnkEmpNotPaidOut" runat="server" Text="Employee not paid out" />
  <asp:LinkButton ID="lnkApplyMarkUP" runat="server" Text="Apply markup" />
  <asp:LinkButton ID="lnkRemoveMarkUp" runat="server" Text="Remove markup" />
</form>
<script type="text/javascript">
  teTypeAhead('txtPhase', function (id) { document.getElementById('newPhaseID').value = id; }, 'Project_Phase_ajax', teValueOf('hdnProjectID'));
  // Job codes of the new phase, or of the picked slip's phase when only the job code changes.
  teTypeAhead('txtjobCode', function (id) { document.getElementById('newJobCode').value = id; }, 'ProjectJob_Code_ajax', function () { return teValueOf('newPhaseID')() || teValueOf('hdnPhaseID')(); });
</script>
</body>
</html>
