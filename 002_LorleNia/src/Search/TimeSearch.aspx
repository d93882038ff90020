<%@ Page Language="C#" AutoEventWireup="false" Inherits="LorleNia.TimeSearch" %>
<%@ Register TagPrefix="uc" TagName="DateTimeRangeSelector" Src="~/DateTimeRangeSelector.ascx" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>TimeSearch</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script>
</head>
<body>
<form id="form1" runat="server">
  <asp:LinkButton ID="lnkPrint" runat="server" />
  <asp:Label ID="Label7" runat="server" />
  <asp:Button ID="Button1" runat="server" />
  <asp:Button ID="Button2" runat="server" />
  <asp:Panel ID="pnlmain" runat="server">
    <asp:Panel ID="pnlcontrol" runat="server">
      <asp:Label ID="lblemployee" runat="server" Text="User Name" />
      <asp:TextBox ID="txtclc_user_name_ft" runat="server" />
      <asp:Label ID="lblprojno" runat="server" Text="Project Number" />
      <asp:TextBox ID="txtproject_number_fm" runat="server" />
      <asp:Label ID="lbprojName" runat="server" Text="Project Name" />
      <asp:TextBox ID="txtproject_name_fm" runat="server" />
      <asp:Label ID="lblProjDepartment" runat="server" Text="Department" />
      <asp:TextBox ID="txtdepartment_fm" runat="server" />
      <asp:Label ID="lblPhase" runat="server" Text="Phase Name" />
      <asp:TextBox ID="txtclc_display_phasename" runat="server" />
      <asp:Label ID="lblJobcode" runat="server" Text="Job Code Name" />
      <asp:TextBox ID="txtclc_display_jobcodename" runat="server" />
      <asp:Label ID="lbltask" runat="server" Text="Task Name" />
      <asp:TextBox ID="txtclc_display_taskname" runat="server" />
      <asp:Label ID="lbldate" runat="server" Text="Slip Date" />
      <uc:DateTimeRangeSelector ID="drsslip_date" runat="server" />
      <asp:Label ID="lbltype" runat="server" Text="Slip Type" />
      <asp:RadioButtonList ID="rdoslip_type_id" runat="server" />
      <asp:TextBox ID="txtclc_slip_code" runat="server" />
      <asp:Label ID="lblmarkup" runat="server" Text="Markup" />
      <asp:RadioButtonList ID="rdoflag_markup" runat="server" />
      <asp:Label ID="lblnonre" runat="server" Text="Reimbursable" />
      <asp:RadioButtonList ID="rdoflag_reimbursable" runat="server" />
      <asp:Label ID="lblempim" runat="server" Text="Employee Reimbursable" />
      <asp:RadioButtonList ID="rdoflag_employee_reimbursable" runat="server" />
      <asp:Label ID="lblhrs" runat="server" Text="Hours" />
      <asp:TextBox ID="txthours" runat="server" />
      <asp:Label ID="lblratetype" runat="server" Text="Rate Type" />
      <asp:TextBox ID="txtrate_type_id" runat="server" />
      <asp:Label ID="lbldesc" runat="server" Text="Description" />
      <asp:TextBox ID="txtdescription" runat="server" />
      <asp:Label ID="lblrole" runat="server" Text="Employee Role" />
      <asp:TextBox ID="txtemployee_role" runat="server" />
      <asp:Label ID="lblslstatus" runat="server" Text="Completion Image" />
      <asp:TextBox ID="txtcompletion_image" runat="server" />
      <asp:Label ID="lblchst" runat="server" Text="Charge Status" />
      <asp:TextBox ID="txtcharge_status_id" runat="server" />
      <asp:Label ID="lblprjtype" runat="server" Text="Project Type Name" />
      <asp:TextBox ID="txtclc_project_type_name_fm" runat="server" />
      <asp:Label ID="prjstatus" runat="server" Text="Status" />
      <asp:TextBox ID="txtstatus_fm" runat="server" />
      <asp:Label ID="lblchgtype" runat="server" Text="Project Type" />
      <asp:RadioButtonList ID="rdoproject_type_display_ft" runat="server" />
      <asp:Label ID="lblprincipal" runat="server" Text="Principle" />
      <asp:TextBox ID="txtprinciple_id_fm" runat="server" />
      <asp:Label ID="lblprjleader" runat="server" Text="Project" />
      <asp:TextBox ID="txtproject_id" runat="server" />
      <asp:Label ID="lblservicetype" runat="server" Text="Cap" />
      <asp:RadioButtonList ID="rdoflag_cap_ft" runat="server" />
      <asp:Label ID="lblemppdout" runat="server" Text="Employee Paid Out" />
      <asp:RadioButtonList ID="rdoflag_employee_paid_out" runat="server" />
      <asp:Label ID="Label1" runat="server" Text="Approved" />
      <asp:RadioButtonList ID="rdoflag_approved" runat="server" />
      <asp:CheckBox ID="chkclc_project_requires_approval" runat="server" Text="Project Requires Approval" />
      <asp:Label ID="lblappby" runat="server" Text="Approved By" />
      <asp:TextBox ID="txtapproved_by_id" runat="server" />
      <asp:Label ID="lblinvoicest" runat="server" Text="Invoice Status" />
      <asp:TextBox ID="txt_Invoice_Status" runat="server" />
      <asp:Label ID="lblinvno" runat="server" Text="Invoice Number" />
      <asp:TextBox ID="txtclc_invoice_number" runat="server" />
    </asp:Panel>
  </asp:Panel>
  <asp:Panel ID="panel1" runat="server">
    <asp:Button ID="btnextend" runat="server" Text="Extend" />
    <asp:Button ID="btnreduce" runat="server" Text="Reduce" />
    <asp:Button ID="btnsearch" runat="server" Text="Search" />
  </asp:Panel>
</form>
</body>
</html>
