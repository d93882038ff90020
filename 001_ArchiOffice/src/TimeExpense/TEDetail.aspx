<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.TEDetail" %>
<!DOCTYPE html>
<%-- One time or expense slip (shown in TimeAndExpense.aspx's frame, ?SlipID= opens a slip): the
     employee, project, phase, job code and task (ids in the Hidden* fields), date, hours, rate,
     charge status, tax, receipt and approval; the day's slips in gridDetails. --%>
<html>
<head runat="server"><title>Slip</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script>
</head>
<body>
<%-- Before the form: the code's message scripts run at the form's start. --%>
<div id="divMessage"></div>
<form id="TeDeailForm" runat="server" enctype="multipart/form-data">
  <asp:RadioButton ID="optTime" runat="server" GroupName="SlipType" Text="Time" Checked="true" />
  <asp:RadioButton ID="optExpense" runat="server" GroupName="SlipType" Text="Expense" />
  <asp:FileUpload ID="floadreceipt" runat="server" />
  <asp:Button ID="saveBtn" runat="server" Text="Save" />
  <asp:Panel ID="pnlApprovedcontrols" runat="server">
    <asp:CheckBox ID="chkrequireApproval" runat="server" AutoPostBack="true" Text="Approved" />
  </asp:Panel>
  <div id="Main" runat="server"></div>
  <asp:Button ID="cmdAddUpdate" runat="server" Text="Add" />
  <div id="Div_EditableFields" runat="server"></div>
  <asp:Panel ID="pnlTextFields" runat="server" />
  <asp:Label ID="Label1" runat="server" />
  <asp:TextBox ID="txtEmpName" runat="server" />
  <asp:TextBox ID="txtProjectName" runat="server" />
  <asp:Label ID="Label3" runat="server" />
  <asp:Image ID="imgSlipstatus" runat="server" />
  <asp:Label ID="lblTEStatus" runat="server" />
  <asp:Label ID="lblApprovedBy" runat="server" />
  <asp:TextBox ID="txtPhaseName" runat="server" />
  <asp:Label ID="Label4" runat="server" />
  <asp:TextBox ID="txtJobCodeName" runat="server" />
  <asp:Label ID="Label13" runat="server" />
  <asp:TextBox ID="txttask" runat="server" />
  <asp:Label ID="Label5" runat="server" />
  <asp:TextBox ID="txtDate" runat="server" />
  <asp:Label ID="Label6" runat="server" />
  <asp:CheckBox ID="chkER" runat="server" />
  <asp:CheckBox ID="chkEPO" runat="server" />
  <asp:CheckBox ID="chkClientNR" runat="server" />
  <asp:CheckBox ID="chkApplymarkup" runat="server" />
  <asp:Label ID="lblRole_Exp_Type" runat="server" />
  <asp:DropDownList ID="ddRole" runat="server" />
  <asp:DropDownList ID="ddExpenseType" runat="server" />
  <asp:Label ID="Label8" runat="server" />
  <asp:Label ID="Label9" runat="server" />
  <asp:Label ID="lblHrsUsed" runat="server" />
  <div id="div_Timer" runat="server"></div>
  <asp:Label ID="Label11" runat="server" />
  <asp:TextBox ID="txtStartTime" runat="server" />
  <asp:Label ID="Label12" runat="server" />
  <asp:TextBox ID="txtEndTime" runat="server" />
  <asp:ImageButton ID="cmd_Timer" runat="server" AlternateText="cmd_Timer" />
  <asp:ImageButton ID="cmd_Clear" runat="server" AlternateText="cmd_Clear" />
  <div id="div_Receipt" runat="server"></div>
  <asp:Label ID="Label7" runat="server" />
  <asp:LinkButton ID="lnkrcpt" runat="server" Text="Receipt" />
  <asp:ImageButton ID="imgbtnattachrcpt" runat="server" AlternateText="imgbtnattachrcpt" />
  <asp:ImageButton ID="imgbtnclearrecipt" runat="server" AlternateText="imgbtnclearrecipt" />
  <asp:Label ID="lblTimedisplay" runat="server" />
  <asp:Label ID="labExpenseDisplay" runat="server" />
  <asp:Label ID="lblHrs_Units" runat="server" />
  <asp:TextBox ID="txtHours" runat="server" />
  <asp:Label ID="Label14" runat="server" />
  <asp:TextBox ID="txtRate" runat="server" />
  <asp:Label ID="lblAmount" runat="server" />
  <asp:Label ID="Label15" runat="server" />
  <asp:DropDownList ID="ddRateType" runat="server" />
  <asp:Label ID="Label16" runat="server" />
  <asp:Label ID="lblTotalWithTax" runat="server" />
  <asp:Label ID="Label17" runat="server" />
  <asp:DropDownList ID="ddChargeStatus" runat="server" />
  <a id="lnkslipstatus" runat="server"></a>
  <asp:Label ID="lblStatus" runat="server" />
  <asp:Label ID="lblInvoiceNumber" runat="server" />
  <asp:Label ID="Label19" runat="server" />
  <asp:TextBox ID="txtDescription" runat="server" />
  <asp:Label ID="Label21" runat="server" />
  <asp:TextBox ID="txtNotes" runat="server" />
  <asp:Label ID="lblHrsRemaining" runat="server" />
  <div id="TE_Entries" runat="server"></div>
  <asp:Label ID="Label22" runat="server" />
  <asp:DropDownList ID="ddEmployee" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label24" runat="server" />
  <asp:DropDownList ID="ddProject" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label23" runat="server" />
  <asp:TextBox ID="txtGridDate" runat="server" AutoPostBack="true" />
  <asp:ImageButton ID="cmdPrevDayGrid" runat="server" AlternateText="cmdPrevDayGrid" />
  <asp:ImageButton ID="cmdTodaytDayGrid" runat="server" AlternateText="cmdTodaytDayGrid" />
  <asp:ImageButton ID="cmdNextDayGrid" runat="server" AlternateText="cmdNextDayGrid" />
  <div id="div_TEGrid" runat="server"></div>
  <asp:TextBox ID="txttotalhours" runat="server" />
  <asp:TextBox ID="txtexptotal" runat="server" />
  <asp:Label ID="lblcurrent" runat="server" />
  <asp:Label ID="lblresult" runat="server" />
  <asp:HiddenField ID="Hidden_TEID" runat="server" />
  <asp:HiddenField ID="HiddenProjectName" runat="server" />
  <asp:HiddenField ID="HiddenPhaseName" runat="server" />
  <asp:HiddenField ID="HiddenJobCodeName" runat="server" />
  <asp:HiddenField ID="Hiddentask" runat="server" />
  <asp:HiddenField ID="HiddenEmpName" runat="server" />
  <asp:HiddenField ID="HiddenStartTime" runat="server" />
  <asp:HiddenField ID="HiddenEndTime" runat="server" />
  <asp:HiddenField ID="HiddenIndexWanted" runat="server" />
  <asp:HiddenField ID="_EmployeeLIst" runat="server" />
  <asp:HiddenField ID="Hiddenstate" runat="server" />
  <asp:HiddenField ID="datastate" runat="server" />
  <asp:HiddenField ID="HiddenEntryType" runat="server" />
  <asp:HiddenField ID="hiddeniscostratechanged" runat="server" />
  <asp:HiddenField ID="hiddeniscostrate" runat="server" />
  <asp:HiddenField ID="hiddeneditable" runat="server" />
  <asp:HiddenField ID="HiddenField1" runat="server" />
  <asp:HiddenField ID="Hiddenusertaskfortask" runat="server" />
  <asp:HiddenField ID="hiddenHoursUsed" runat="server" />
  <asp:HiddenField ID="hiddenHoursRemaining" runat="server" />
  <asp:HiddenField ID="HiddenTimerRoundToMinutes" runat="server" />
  <asp:HiddenField ID="filenamechanged" runat="server" />
  <asp:HiddenField ID="rowid" runat="server" />
  <asp:HiddenField ID="HiddentxtEmpName" runat="server" />
  <asp:HiddenField ID="taxParams" runat="server" />
  <asp:HiddenField ID="hdninvoicid" runat="server" />
  <asp:HiddenField ID="hdninvoiceno" runat="server" />
  <asp:HiddenField ID="hdntax_method" runat="server" />
  <asp:HiddenField ID="hdntax_rate1" runat="server" />
  <asp:HiddenField ID="hdntax_rate2" runat="server" />
  <asp:HiddenField ID="hdntax_rate_exp" runat="server" />
  <asp:HiddenField ID="hdntax_rate_time" runat="server" />
  <asp:HiddenField ID="hdnprojecttaxdetail" runat="server" />
  <asp:HiddenField ID="hdnPSTGST" runat="server" />
  <asp:HiddenField ID="hdnreceiptName" runat="server" />
  <asp:HiddenField ID="pnumber" runat="server" />
  <asp:HiddenField ID="pname" runat="server" />
  <asp:HiddenField ID="hdnReceiptPath" runat="server" />
  <asp:HiddenField ID="hdnempRate" runat="server" />
  <asp:HiddenField ID="hdnBufferState" runat="server" />
  <asp:HiddenField ID="hdnOldPhaseID" runat="server" />
  <asp:DropDownList ID="ddlteemployee" runat="server" style="display:none" />
  <asp:HiddenField ID="hdncurrentID" runat="server" />
  <asp:HiddenField ID="hdnIDcollection" runat="server" />
  <asp:HiddenField ID="hdnAOMode" runat="server" />
  <asp:HiddenField ID="hdnServiceType" runat="server" />
  <asp:HiddenField ID="hdnchkPST" runat="server" />
  <asp:HiddenField ID="hdnchkGST" runat="server" />
  <asp:TextBox ID="txtusercostrate" runat="server" />
  <asp:Panel ID="pnlsliptax" runat="server" />
  <asp:DropDownList ID="ddlTaxType" runat="server">
    <asp:ListItem Value="no_tax" Text="No tax" />
    <asp:ListItem Value="flat_rate" Text="Flat rate" />
    <asp:ListItem Value="slip_specific" Text="Slip specific" />
    <asp:ListItem Value="two_rates" Text="Two rates" />
  </asp:DropDownList>
  <asp:Label ID="Label30" runat="server" />
  <asp:Label ID="lblCstmTaxPST" runat="server" />
  <asp:CheckBox ID="chkapplyPST" runat="server" />
  <asp:Label ID="Label32" runat="server" />
  <asp:TextBox ID="txtapplyPST" runat="server" />
  <asp:Label ID="Label2" runat="server" />
  <asp:Label ID="lblCstmTaxGST" runat="server" />
  <asp:CheckBox ID="chkapplyGST" runat="server" />
  <asp:Label ID="Label33" runat="server" />
  <asp:TextBox ID="txtapplyGST" runat="server" />
  <asp:Label ID="Lbel" runat="server" />
  <asp:Label ID="lblExt" runat="server" />
  <asp:Label ID="lblCstmPSTBtm" runat="server" />
  <asp:Label ID="lblCalTax1" runat="server" />
  <asp:Label ID="lblCstmGSTBtm" runat="server" />
  <asp:Label ID="lblCalTax2" runat="server" />
  <asp:Label ID="Label28" runat="server" />
  <asp:Label ID="lblCalcTaxTotal" runat="server" />
  <asp:GridView ID="gridDetails" runat="server" AutoGenerateColumns="false" DataKeyNames="TEID">
    <Columns>
      <asp:BoundField DataField="TE_Type" HeaderText="Type" />
      <asp:BoundField DataField="Project" HeaderText="Project" />
      <asp:TemplateField HeaderText="Hours">
        <ItemTemplate><div id="div_Hrs" runat="server"><%# Eval("Hours") %></div></ItemTemplate>
      </asp:TemplateField>
      <asp:BoundField DataField="total" HeaderText="Total" DataFormatString="{0:0.00}" />
      <asp:CommandField ShowSelectButton="true" />
    </Columns>
  </asp:GridView>
</form>
<script type="text/javascript">
  teLocalList('txtEmpName', 'HiddenEmpName', 'ddlteemployee');
  // The slip's tax as the save reads it: method, rates in percent, which rates apply.
  theForm.onsubmit = function () {
    var v = function (id) { return document.getElementById(id); };
    v('hdntax_method').value = v('ddlTaxType').value;
    v('hdntax_rate1').value = v('txtapplyPST').value;
    v('hdntax_rate2').value = v('txtapplyGST').value;
    v('hdnchkPST').value = v('chkapplyPST').checked ? 'CHECKED' : '';
    v('hdnchkGST').value = v('chkapplyGST').checked ? 'CHECKED' : '';
    return true;
  };
  teTypeAhead('txtProjectName', 'HiddenProjectName', 'PROJECT_AJAX', teValueOf('HiddenEmpName'));
  teTypeAhead('txtPhaseName', 'HiddenPhaseName', 'Project_Phase_ajax', teValueOf('HiddenProjectName'));
  teTypeAhead('txtJobCodeName', 'HiddenJobCodeName', 'ProjectJob_Code_ajax', teValueOf('HiddenPhaseName'));
  // The job code's bill rate in the rate box (AOAjax's getRateTax); an expense slip takes its expense type's.
  document.getElementById('txtJobCodeName').addEventListener('change', function () {
    var jobCode = teValueOf('HiddenJobCodeName')(), user = teValueOf('HiddenEmpName')();
    if (!jobCode || !user || document.getElementById('optExpense').checked) return;
    var xhr = new XMLHttpRequest();
    xhr.open('GET', '../AOAjax.ashx?CustomCall=getRateTax&RateType=JobCode&userID=' + encodeURIComponent(user) + '&job_code_id=' + encodeURIComponent(jobCode));
    xhr.onload = function () {
      var rate = xhr.responseText ? JSON.parse(xhr.responseText).billRate : null;
      if (rate != null) document.getElementById('txtRate').value = rate;
    };
    xhr.send();
  });
  // The expense type's amount in the rate box and its quantity in an empty hours box (as the expense log's entry line).
  document.getElementById('ddExpenseType').addEventListener('change', function () {
    if (!this.value) return;
    var xhr = new XMLHttpRequest();
    xhr.open('GET', '../AOAjax.ashx?CustomCall=getRateTax&RateType=Accountcode&userID=' + encodeURIComponent(teValueOf('HiddenEmpName')()) + '&account_id=' + encodeURIComponent(this.value));
    xhr.onload = function () {
      var rate = xhr.responseText ? JSON.parse(xhr.responseText) : {};
      if (rate.billRate != null) document.getElementById('txtRate').value = rate.billRate;
      if (rate.quantity != null && !document.getElementById('txtHours').value) document.getElementById('txtHours').value = rate.quantity;
    };
    xhr.send();
  });
  // A click on one of the day's slips opens it (rowid: the row's index).
  (function () {
    var rows = document.getElementById('gridDetails') ? document.getElementById('gridDetails').rows : [];
    for (var i = 1; i < rows.length; i++) rows[i].onclick = (function (index) {
      return function (e) {
        if (e.target.tagName == 'A') return;
        document.getElementById('rowid').value = index; __doPostBack('selctrowid', '');
      };
    })(i - 1);
  })();
</script>
</body>
</html>
