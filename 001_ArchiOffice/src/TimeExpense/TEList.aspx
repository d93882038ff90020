<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.TEList" %>
<!DOCTYPE html>
<%-- The list of slips (the Dashboard's list, a search's result or an invoice's slips) and the
     actions on the listed slips: bill to a finalized invoice, unbill, approve, unapprove, rates,
     charge status, reimbursement, markup, project, phase and job code. A row's radio button picks
     the slip (teselectedid), its project (hdnProjectID) for duplicate, delete and bill, and its
     phase (hdnPhaseID), whose job codes a new job code is picked from. --%>
<html>
<head id="Head1" runat="server"><title>Time and Expense List</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script>
<style>.dialog { display: none; }</style>
</head>
<body>
<form id="form1" runat="server">
  <asp:LinkButton ID="lnkfind" runat="server" Text="Find" OnClientClick="location.href='../Search/TimeSearch.aspx'; return false;" />
  <asp:LinkButton ID="lnkrefind" runat="server" Text="Refind" OnClientClick="location.href='../Search/TimeSearch.aspx'; return false;" />
  <asp:LinkButton ID="lnkBill" runat="server" Text="Mark as billed" />
  <asp:LinkButton ID="lnkUnBill" runat="server" Text="Unbill" />
  <asp:LinkButton ID="lnkApprove" runat="server" Text="Approve" />
  <asp:LinkButton ID="lnkUnApprove" runat="server" Text="Unapprove" />
  <asp:GridView ID="gridTE" runat="server" AutoGenerateColumns="false" AllowSorting="true" AllowPaging="true" PageSize="25" DataKeyNames="time_expense_id">
    <Columns>
      <asp:TemplateField>
        <ItemTemplate><input type="radio" name="pickSlip" onclick="lf_pickSlip('<%# Eval("time_expense_id") %>', '<%# Eval("project_id") %>', '<%# Eval("phase_id") %>')" /></ItemTemplate>
      </asp:TemplateField>
      <asp:TemplateField HeaderText="Status">
        <ItemTemplate><a href='<%# Eval("postbackURL") %>' target="_parent"><img src='<%# Eval("clc_completion_image") %>' alt='<%# Eval("clc_completion_image") %>' /></a></ItemTemplate>
      </asp:TemplateField>
      <asp:BoundField DataField="slip_date" HeaderText="Date" SortExpression="slip_date" DataFormatString="{0:d}" />
      <asp:BoundField DataField="slip_type_id" HeaderText="Type" SortExpression="slip_type_id" />
      <asp:TemplateField HeaderText="Project #" SortExpression="clc_project_number">
        <ItemTemplate><asp:Label ID="lblpnum" runat="server" Text='<%# Eval("clc_project_number") %>' /></ItemTemplate>
      </asp:TemplateField>
      <asp:TemplateField HeaderText="Project" SortExpression="clc_project_name">
        <ItemTemplate><asp:Label ID="lblpname" runat="server" Text='<%# Eval("clc_project_name") %>' /></ItemTemplate>
      </asp:TemplateField>
      <asp:BoundField DataField="clc_display_phasename" HeaderText="Phase" SortExpression="clc_display_phasename" />
      <asp:BoundField DataField="job_code_name" HeaderText="Job code" SortExpression="job_code_name" />
      <asp:BoundField DataField="clc_display_taskname" HeaderText="Description" SortExpression="clc_display_taskname" />
      <asp:BoundField DataField="UserName" HeaderText="Employee" SortExpression="UserName" />
      <asp:BoundField DataField="hours" HeaderText="Hours" SortExpression="hours" DataFormatString="{0:0.00}" />
      <asp:TemplateField HeaderText="Rate" SortExpression="bill_rate">
        <ItemTemplate><asp:Label ID="lbllbillrate" runat="server" Text='<%# Eval("bill_rate", "{0:0.00}") %>' /></ItemTemplate>
      </asp:TemplateField>
      <asp:TemplateField HeaderText="Ext" SortExpression="total">
        <ItemTemplate><asp:Label ID="lbllexttotal" runat="server" Text='<%# Eval("total", "{0:0.00}") %>' /></ItemTemplate>
      </asp:TemplateField>
    </Columns>
  </asp:GridView>
  <asp:Label ID="lblhours" runat="server" Text="Hours" /> <asp:TextBox ID="txthours" runat="server" />
  <asp:Label ID="lblTime" runat="server" Text="Time" /> <asp:TextBox ID="txttime" runat="server" />
  <asp:Label ID="lblExpense" runat="server" Text="Expense" /> <asp:TextBox ID="txtexpense" runat="server" />
  <div id="divbilled" class="dialog">
    <asp:Label ID="lbInvoiceMsg" runat="server" />
    <asp:DropDownList ID="ddlInvoices" runat="server" />
    <asp:Button ID="btnMarkBilled" runat="server" Text="Mark billed" />
    <asp:Button ID="btnCancelBilled" runat="server" Text="Cancel" OnClientClick="document.getElementById('divbilled').style.display='none'; return false;" />
  </div>
  <asp:TextBox ID="txtFind" runat="server" />
  <asp:ImageButton ID="cmdFind" runat="server" AlternateText="cmdFind" />
  <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
  <asp:LinkButton ID="LinkButton4" runat="server" Text="LinkButton4" />
  <asp:LinkButton ID="lnkduplicate" runat="server" Text="Duplicate" />
  <asp:LinkButton ID="btnDelete" runat="server" Text="Delete" />
  <asp:LinkButton ID="btnDeleteAll" runat="server" Text="Delete all" />
  <asp:LinkButton ID="LinkButton2" runat="server" Text="LinkButton2" />
  <asp:LinkButton ID="LinkButton1" runat="server" Text="LinkButton1" />
  <asp:LinkButton ID="LinkButton3" runat="server" Text="LinkButton3" />
  <asp:LinkButton ID="LinkButton5" runat="server" Text="LinkButton5" />
  <asp:LinkButton ID="btnfindall" runat="server" Text="Find all" />
  <asp:LinkButton ID="lnkPrintTElist" runat="server" Text="Print list" />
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
  <asp:HiddenField ID="slipid" runat="server" />
  <asp:HiddenField ID="hdnsec" runat="server" />
  <asp:HiddenField ID="hdnUserID" runat="server" />
  <asp:HiddenField ID="hdnProjectID" runat="server" />
  <asp:HiddenField ID="hdnPhaseID" runat="server" />
  <asp:HiddenField ID="teselectedid" runat="server" />
  <asp:HiddenField ID="newProjectID" runat="server" />
  <asp:HiddenField ID="hndslipCount" runat="server" />
  <asp:HiddenField ID="hdnAOMode" runat="server" />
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
    <asp:Label ID="Label1" runat="server" Text="Job code" />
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
  <asp:Label ID="Label4" runat="server" />
  <asp:DropDownList ID="ddlchargestatus" runat="server" />
  <asp:Button ID="btnUpdateUpdateChrgStatus" runat="server" Text="Update" />
  <asp:Button ID="Button9" runat="server" Text="Cancel" />
</form>
<script type="text/javascript">
  teTypeAhead('txtPhase', function (id) { document.getElementById('newPhaseID').value = id; }, 'Project_Phase_ajax', teValueOf('hdnProjectID'));
  // Job codes of the new phase, or of the picked slip's phase when only the job code changes.
  teTypeAhead('txtjobCode', function (id) { document.getElementById('newJobCode').value = id; }, 'ProjectJob_Code_ajax', function () { return teValueOf('newPhaseID')() || teValueOf('hdnPhaseID')(); });
</script>
</body>
</html>
