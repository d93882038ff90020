<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.ProjectCheckListTaskView" %>
<%@ Register TagPrefix="ao" Namespace="ArchiOffice" Assembly="ArchiOffice" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>ProjectCheckListTaskView</title>
<script type="text/javascript">
  // The task's status, clicked: Completed and Pending in turn; the save writes the changed status.
  function fpToggleStatus(label) {
    label.textContent = label.textContent == 'Completed' ? 'Pending' : 'Completed';
    document.getElementById('hdnStatus').value = label.textContent;
    document.getElementById('hdnlabelChgd').value = 'true';
  }
</script></head>
<body>
<form id="Checklisttaskview" runat="server">
  <asp:ScriptManager ID="ScriptManager1" runat="server" />
  <asp:ImageButton ID="cmd_delete" runat="server" AlternateText="cmd_delete" />
  <asp:LinkButton ID="lnkdelete" runat="server" Text="lnkdelete" />
  <asp:Label ID="Label7" runat="server" />
  <asp:TextBox ID="txtPhase" runat="server" />
  <asp:Label ID="Label9" runat="server" />
  <asp:TextBox ID="txtTask" runat="server" />
  <asp:LinkButton ID="lnkToDo" runat="server" Text="lnkToDo" />
  <asp:CheckBox ID="chkbox" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label10" runat="server" />
  <asp:Label ID="Label11" runat="server" />
  <asp:TextBox ID="txtProject" runat="server" />
  <asp:Label ID="lblStatus" runat="server" onclick="fpToggleStatus(this);" style="cursor: pointer" />
  <asp:LinkButton ID="lnkViewToDo" runat="server" Text="lnkViewToDo" />
  <asp:TextBox ID="txttype" runat="server" />
  <asp:Panel ID="pnlbudget" runat="server" />
  <asp:Label ID="Label12" runat="server" />
  <asp:Label ID="Label1" runat="server" />
  <asp:Label ID="Label2" runat="server" />
  <asp:Label ID="Label3" runat="server" />
  <asp:TextBox ID="txtstart" runat="server" />
  <asp:TextBox ID="txtend" runat="server" />
  <asp:TextBox ID="txthrs" runat="server" />
  <asp:TextBox ID="txtamount" runat="server" />
  <asp:Panel ID="pnlactual" runat="server" />
  <asp:Label ID="Label4" runat="server" />
  <asp:Label ID="Label5" runat="server" />
  <asp:Label ID="Label6" runat="server" />
  <asp:Label ID="Label8" runat="server" />
  <asp:TextBox ID="txtactstart" runat="server" />
  <asp:TextBox ID="txtactend" runat="server" />
  <asp:TextBox ID="txtacthrs" runat="server" />
  <asp:TextBox ID="txtactamt" runat="server" />
  <asp:Panel ID="pnlvariance" runat="server" />
  <asp:Label ID="Label13" runat="server" />
  <asp:Label ID="Label14" runat="server" />
  <asp:Label ID="Label15" runat="server" />
  <asp:Label ID="Label16" runat="server" />
  <asp:TextBox ID="txtvstrat" runat="server" />
  <asp:Label ID="lblVarStDays" runat="server" />
  <asp:TextBox ID="txtvsend" runat="server" />
  <asp:Label ID="lblVarEndDays" runat="server" />
  <asp:TextBox ID="txtvhrs" runat="server" />
  <asp:TextBox ID="txtvamt" runat="server" />
  <asp:Label ID="lblactual" runat="server" />
  <asp:Label ID="lblestimated" runat="server" />
  <asp:TextBox ID="txtactual" runat="server" />
  <asp:TextBox ID="txtestimated" runat="server" />
  <asp:Label ID="Label17" runat="server" />
  <asp:TextBox ID="txtdescription" runat="server" />
  <asp:Button ID="btdone" runat="server" Text="btdone" />
  <asp:Label ID="lblcontact" runat="server" />
  <asp:GridView ID="gridcontact" runat="server" AutoGenerateColumns="false"><Columns><asp:TemplateField HeaderText="Contact"><ItemTemplate><asp:CheckBox ID="chkAssign" runat="server" Checked='<%# Convert.ToString(Eval("chk")) == "1" %>' /><asp:Label ID="lblContact_id" runat="server" Text='<%# Eval("contact_id") %>' Style="display:none" /><asp:HiddenField ID="hdnPTCId" runat="server" Value='<%# Eval("project_task_contact_id") %>' /><asp:Label ID="lblContact" runat="server" Text='<%# Eval("contact_name") %>' /> <%# Eval("contact_role") %></ItemTemplate></asp:TemplateField></Columns></asp:GridView>
  <asp:Label ID="lblprojteam" runat="server" />
  <asp:GridView ID="gridprojectteam" runat="server" AutoGenerateColumns="false"><Columns><asp:TemplateField HeaderText="Team"><ItemTemplate><asp:CheckBox ID="chkprjAssign" runat="server" Checked='<%# Convert.ToString(Eval("chk")) == "1" %>' /><asp:Label ID="lbluser_id" runat="server" Text='<%# Eval("user_id") %>' Style="display:none" /><asp:Label ID="lblproject_task_user_id" runat="server" Text='<%# Eval("project_task_user_id") %>' Style="display:none" /><asp:Label ID="lblemployee" runat="server" Text='<%# Eval("clc_user_name") %>' /> <%# Eval("member_role") %></ItemTemplate></asp:TemplateField></Columns></asp:GridView>
  <asp:HiddenField ID="hdnStatus" runat="server" />
  <asp:HiddenField ID="hdnlabelChgd" runat="server" Value="false" />
  <asp:HiddenField ID="hdnNewDate" runat="server" />
  <asp:HiddenField ID="hdnPhaseId" runat="server" />
  <asp:HiddenField ID="hdnEventTODOID" runat="server" />
  <asp:HiddenField ID="hdnEventTOIDexits" runat="server" />
  <asp:HiddenField ID="hdnActualEndDate" runat="server" />
  <asp:HiddenField ID="hdnVarianceEndDate" runat="server" />
  <asp:HiddenField ID="hdnDelTask" runat="server" />
  <asp:Panel ID="pnldelete" runat="server" />
  <asp:Label ID="lblMessage" runat="server" />
  <asp:Button ID="btnDelToDo" runat="server" Text="btnDelToDo" />
  <asp:Button ID="btnCancel" runat="server" Text="btnCancel" />
</form>
</body>
</html>
