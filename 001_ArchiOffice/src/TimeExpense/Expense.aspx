<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.Expense" %>
<!DOCTYPE html>
<%-- The weekly expense log (TimeAndExpense.aspx's Expense tab): the week's summary, the entry line
     (date, project, phase, job code, expense type, description, client non-reimbursable, employee
     reimbursable, quantity, cost, receipt) and the expense slips of the chosen day or week. --%>
<html>
<head runat="server"><title>Expense</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script>
</head>
<body>
<form id="ExpenseCard" runat="server" enctype="multipart/form-data">
  <div id="divMessage"></div>
  <asp:DropDownList ID="ddEmployee" runat="server" AutoPostBack="true" />
  <asp:TextBox ID="txtTEWeek" runat="server" AutoPostBack="true" />
  <asp:FileUpload ID="floadreceipt" runat="server" />
  <asp:ImageButton ID="btnNew" runat="server" AlternateText="Save" />
  <asp:Panel ID="crInfocontainer" runat="server">
    <asp:HiddenField ID="CrSymbol" runat="server" />
    <asp:HiddenField ID="CrDecimalSeperator" runat="server" />
    <asp:HiddenField ID="CrGroupSeperator" runat="server" />
    <asp:HiddenField ID="crTestValue" runat="server" />
  </asp:Panel>
  <asp:HiddenField ID="hdnBufferState" runat="server" />
  <asp:Label ID="Lbl_Emp" runat="server" />
  <asp:Button ID="cmdMe" runat="server" Text="Me" />
  <asp:Label ID="Label17" runat="server" />
  <asp:ImageButton ID="cmdPreviousWeek" runat="server" AlternateText="cmdPreviousWeek" />
  <asp:ImageButton ID="cmdThisWeek" runat="server" AlternateText="cmdThisWeek" />
  <asp:ImageButton ID="cmdNextWeek" runat="server" AlternateText="cmdNextWeek" />
  <asp:Button ID="cmdOneDay" runat="server" Text="Day" />
  <asp:Panel ID="pnlContainer" runat="server" />
  <div id="Total_Div1" runat="server"></div>
  <asp:Label ID="Label15" runat="server" />
  <div id="Sun_Div1" runat="server"></div>
  <asp:Label ID="lblSunday" runat="server" />
  <asp:Label ID="Sun_Date" runat="server" />
  <div id="Mon_Div1" runat="server"></div>
  <asp:Label ID="lblMonday" runat="server" />
  <asp:Label ID="Mon_Date" runat="server" />
  <div id="Tue_Div1" runat="server"></div>
  <asp:Label ID="lblTuesday" runat="server" />
  <asp:Label ID="Tue_Date" runat="server" />
  <div id="Wed_Div1" runat="server"></div>
  <asp:Label ID="lblWednesday" runat="server" />
  <asp:Label ID="Wed_Date" runat="server" />
  <div id="Thu_Div1" runat="server"></div>
  <asp:Label ID="lblThursday" runat="server" />
  <asp:Label ID="Thu_Date" runat="server" />
  <div id="Fri_Div1" runat="server"></div>
  <asp:Label ID="lblFriday" runat="server" />
  <asp:Label ID="Fri_Date" runat="server" />
  <div id="Sat_Div1" runat="server"></div>
  <asp:Label ID="lblSaturday" runat="server" />
  <asp:Label ID="Sat_Date" runat="server" />
  <div id="Total_Div4" runat="server"></div>
  <asp:Label ID="Exp_Ent_Total" runat="server" />
  <div id="Sun_Div4" runat="server"></div>
  <asp:Label ID="Exp_Ent_SUN" runat="server" />
  <div id="Mon_Div4" runat="server"></div>
  <asp:Label ID="Exp_Ent_MON" runat="server" />
  <div id="Tue_Div4" runat="server"></div>
  <asp:Label ID="Exp_Ent_TUE" runat="server" />
  <div id="Wed_Div4" runat="server"></div>
  <asp:Label ID="Exp_Ent_Wed" runat="server" />
  <div id="Thu_Div4" runat="server"></div>
  <asp:Label ID="Exp_Ent_THU" runat="server" />
  <div id="Fri_Div4" runat="server"></div>
  <asp:Label ID="Exp_Ent_FRI" runat="server" />
  <div id="Sat_Div4" runat="server"></div>
  <asp:Label ID="Exp_Ent_SAT" runat="server" />
  <asp:Label ID="lbl_EmpNameAndWeekDay" runat="server" />
  <asp:Label ID="lbldate" runat="server" />
  <asp:Label ID="Label19" runat="server" />
  <asp:Label ID="Label21" runat="server" />
  <asp:Label ID="Label23" runat="server" />
  <asp:Label ID="Label9" runat="server" />
  <asp:Label ID="Label25" runat="server" />
  <asp:Label ID="Label10" runat="server" />
  <asp:Label ID="Label27" runat="server" />
  <asp:Label ID="Label29" runat="server" />
  <asp:Label ID="Label11" runat="server" />
  <asp:ImageButton ID="imgAtchRecipt" runat="server" AlternateText="Attach receipt" />
  <asp:TextBox ID="txtSlipDateheader" runat="server" />
  <asp:TextBox ID="txtProjectHeader" runat="server" />
  <asp:TextBox ID="txtPhaseHeader" runat="server" />
  <asp:TextBox ID="txtJobCodeHeader" runat="server" />
  <asp:TextBox ID="txtExpenseTypeHeader" runat="server" />
  <asp:TextBox ID="txtDescriptionHeader" runat="server" />
  <asp:CheckBox ID="chkNRIHeader" runat="server" />
  <asp:CheckBox ID="chkERHeader" runat="server" />
  <asp:TextBox ID="txtQtyHeader" runat="server" />
  <asp:TextBox ID="txtCostHeader" runat="server" />
  <asp:Label ID="lbltotaltxt" runat="server" />
  <asp:TextBox ID="txttotalexpense" runat="server" />
  <asp:HiddenField ID="hdnFlavour" runat="server" />
  <asp:HiddenField ID="HiddenContextDayDate" runat="server" />
  <asp:HiddenField ID="gridTE_HiddenProjectHeader" runat="server" />
  <asp:HiddenField ID="gridTE_HiddenPhaseHeader" runat="server" />
  <asp:HiddenField ID="gridTE_HiddenJobCodeHeader" runat="server" />
  <asp:HiddenField ID="gridEL_HiddenExpenseTypeHeader" runat="server" />
  <asp:HiddenField ID="Hidden_TEID" runat="server" />
  <asp:HiddenField ID="Hidden_modified_by_id" runat="server" />
  <asp:HiddenField ID="HiddenTE_UpdateType" runat="server" />
  <asp:HiddenField ID="Hidden_Tax1" runat="server" />
  <asp:HiddenField ID="Hidden_Tax2" runat="server" />
  <asp:HiddenField ID="gridTE_HiddenuserID" runat="server" />
  <asp:HiddenField ID="filenamechanged" runat="server" />
  <asp:HiddenField ID="hdnreceiptName" runat="server" />
  <asp:HiddenField ID="hndBrate" runat="server" />
  <asp:HiddenField ID="hdnReceiptPath" runat="server" />
  <asp:HiddenField ID="txtTEWeek_HdenValue" runat="server" />
  <asp:HiddenField ID="pnumber" runat="server" />
  <asp:HiddenField ID="pname" runat="server" />
  <asp:HiddenField ID="hdnOldPhaseID" runat="server" />
  <asp:LinkButton ID="lnkrcpt" runat="server" Text="Receipt" />
  <asp:Image ID="cmd_DeleteRecipt" runat="server" />
  <asp:HiddenField ID="AODateFormat" runat="server" />
  <asp:GridView ID="gridEL" runat="server" AutoGenerateColumns="false" DataKeyNames="time_expense_id">
    <Columns>
      <asp:TemplateField>
        <ItemTemplate><asp:HiddenField ID="slipid" runat="server" /><asp:Image ID="imgHasAtchmnt" runat="server" AlternateText="Receipt" /><a href="#" onclick="fpEditSlip(this, '<%# Eval("project_id") %>', '<%# Eval("phase_id") %>', '<%# Eval("job_code_id") %>', '<%# Eval("account_code_id") %>', '<%# Eval("clc_display_receipt_attached") %>'); return false;">Edit</a></ItemTemplate>
      </asp:TemplateField>
      <asp:BoundField DataField="Slip_Date" HeaderText="Date" />
      <asp:BoundField DataField="EmpName" HeaderText="Employee" />
      <asp:BoundField DataField="clc_project_number" HeaderText="Project #" />
      <asp:BoundField DataField="clc_project_name" HeaderText="Project" />
      <asp:BoundField DataField="clc_display_phasename" HeaderText="Phase" />
      <asp:BoundField DataField="job_code_name" HeaderText="Job code" />
      <asp:BoundField DataField="Expense Type" HeaderText="Expense type" />
      <asp:BoundField DataField="Description" HeaderText="Description" />
      <asp:BoundField DataField="NRI" HeaderText="NRI" />
      <asp:BoundField DataField="ER" HeaderText="ER" />
      <asp:BoundField DataField="Qty" HeaderText="Qty" DataFormatString="{0:0.00}" />
      <asp:BoundField DataField="Cost" HeaderText="Cost" DataFormatString="{0:0.00}" />
      <asp:BoundField DataField="total" HeaderText="Total" DataFormatString="{0:0.00}" />
      <asp:TemplateField>
        <ItemTemplate>
          <asp:LinkButton ID="lnkReceipt" runat="server" Text="Receipt" CommandName="fp_DownloadReciptTE" CommandArgument='<%# Eval("time_expense_id") %>' />
          <asp:LinkButton ID="lnkDelete" runat="server" Text="Delete" CommandName="fp_DeleteTE" CommandArgument='<%# Eval("time_expense_id") %>' />
        </ItemTemplate>
      </asp:TemplateField>
    </Columns>
  </asp:GridView>
</form>
<script type="text/javascript">
  teTypeAhead('txtProjectHeader', 'gridTE_HiddenProjectHeader', 'PROJECT_AJAX', teValueOf('gridTE_HiddenuserID'));
  teTypeAhead('txtPhaseHeader', 'gridTE_HiddenPhaseHeader', 'Project_Phase_ajax', teValueOf('gridTE_HiddenProjectHeader'));
  teTypeAhead('txtJobCodeHeader', 'gridTE_HiddenJobCodeHeader', 'ProjectJob_Code_ajax', teValueOf('gridTE_HiddenPhaseHeader'));
  // The expense type: its id, and its amount, quantity and cost rate (hndBrate) from getRateTax.
  teTypeAhead('txtExpenseTypeHeader', function (id) {
    document.getElementById('gridEL_HiddenExpenseTypeHeader').value = id;
    if (!id) return;
    var xhr = new XMLHttpRequest();
    xhr.open('GET', '../AOAjax.ashx?CustomCall=getRateTax&RateType=Accountcode&userID=' + encodeURIComponent(teValueOf('gridTE_HiddenuserID')()) + '&account_id=' + encodeURIComponent(id));
    xhr.onload = function () {
      var rate = xhr.responseText ? JSON.parse(xhr.responseText) : {};
      if (rate.costrate != null) document.getElementById('hndBrate').value = rate.costrate;
      if (rate.billRate != null && !document.getElementById('txtCostHeader').value) document.getElementById('txtCostHeader').value = rate.billRate;
      if (rate.quantity != null && !document.getElementById('txtQtyHeader').value) document.getElementById('txtQtyHeader').value = rate.quantity;
    };
    xhr.send();
  }, 'Account_Code_ajax');
  // The receipt: the chosen file's name, cleared by the delete image.
  document.getElementById('floadreceipt').addEventListener('change', function () {
    document.getElementById('hdnreceiptName').value = this.files.length ? this.files[0].name : '';
  });
  document.getElementById('cmd_DeleteRecipt').addEventListener('click', function () {
    document.getElementById('hdnreceiptName').value = '';
  });
  // Edit: the row's slip goes into the entry line and Save updates it (Hidden_TEID).
  function fpEditSlip(link, project, phase, jobCode, expenseType, receipt) {
    var r = link.parentNode; while (r.tagName != 'TR') r = r.parentNode;
    var cell = function (i) { return r.cells[i].innerText.trim(); };
    var set = function (id, value) { document.getElementById(id).value = value; };
    document.getElementById('Hidden_TEID').value = r.querySelector('input[type=hidden]').value;
    set('HiddenTE_UpdateType', 'EDIT');
    set('txtSlipDateheader', cell(1));
    set('txtProjectHeader', cell(4)); set('gridTE_HiddenProjectHeader', project);
    set('txtPhaseHeader', cell(5)); set('gridTE_HiddenPhaseHeader', phase); set('hdnOldPhaseID', phase);
    set('txtJobCodeHeader', cell(6)); set('gridTE_HiddenJobCodeHeader', jobCode);
    set('txtExpenseTypeHeader', cell(7)); set('gridEL_HiddenExpenseTypeHeader', expenseType);
    set('txtDescriptionHeader', cell(8));
    document.getElementById('chkNRIHeader').checked = cell(9) == '1';
    document.getElementById('chkERHeader').checked = cell(10) == '1';
    set('txtQtyHeader', cell(11)); set('txtCostHeader', cell(12));
    document.getElementById('hdnreceiptName').value = receipt;
  }
</script>
</body>
</html>
