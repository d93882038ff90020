<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.Time1" %>
<!DOCTYPE html>
<%-- The weekly timesheet (shown in TimeAndExpense.aspx's frame): the week's summary per day, the
     entry line (date, project, phase, job code, task, description, charge, hours) and the slips
     of the chosen day or week. --%>
<html>
<head runat="server"><title>Time</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script>
</head>
<body>
<%-- Before the form: the code's message scripts run at the form's start. --%>
<div id="divMessage"></div>
<form id="TimeCard" runat="server">
  <asp:DropDownList ID="ddEmployee" runat="server" AutoPostBack="true" />
  <asp:Button ID="cmdMe" runat="server" Text="Me" />
  <asp:TextBox ID="txtTEWeek" runat="server" AutoPostBack="true" />
  <asp:ImageButton ID="cmdPreviousWeek" runat="server" AlternateText="Previous week" />
  <asp:ImageButton ID="cmdThisWeek" runat="server" AlternateText="This week" />
  <asp:ImageButton ID="cmdNextWeek" runat="server" AlternateText="Next week" />
  <asp:Button ID="cmdOneDay" runat="server" Text="Day" />
  <asp:Panel ID="crInfocontainer" runat="server">
    <asp:HiddenField ID="CrSymbol" runat="server" />
    <asp:HiddenField ID="CrDecimalSeperator" runat="server" />
    <asp:HiddenField ID="CrGroupSeperator" runat="server" />
    <asp:HiddenField ID="crTestValue" runat="server" />
  </asp:Panel>
  <asp:HiddenField ID="hdnBufferState" runat="server" />
  <asp:Label ID="Lbl_Emp" runat="server" />
  <asp:HiddenField ID="Hidden_Tax2" runat="server" />
  <asp:HiddenField ID="Hiddenusertaskfortask" runat="server" />
  <asp:HiddenField ID="Hiddentask" runat="server" />
  <asp:HiddenField ID="pnumber" runat="server" />
  <asp:HiddenField ID="pname" runat="server" />
  <asp:HiddenField ID="txtTEWeek_HdenValue" runat="server" />
  <asp:HiddenField ID="hdnOldPhaseID" runat="server" />
  <asp:HiddenField ID="AODateFormat" runat="server" />
  <asp:Label ID="Label17" runat="server" />
  <asp:Panel ID="pnlContainer" runat="server" />
  <div id="Total_Div1" runat="server"></div>
  <asp:Label ID="Label15" runat="server" />
  <div id="Sun_Div1" runat="server"></div>
  <asp:Label ID="Sun_Date" runat="server" />
  <div id="Mon_Div1" runat="server"></div>
  <asp:Label ID="Mon_Date" runat="server" />
  <div id="Tue_Div1" runat="server"></div>
  <asp:Label ID="Tue_Date" runat="server" />
  <div id="Wed_Div1" runat="server"></div>
  <asp:Label ID="Wed_Date" runat="server" />
  <div id="Thu_Div1" runat="server"></div>
  <asp:Label ID="Thu_Date" runat="server" />
  <div id="Fri_Div1" runat="server"></div>
  <asp:Label ID="Fri_Date" runat="server" />
  <div id="Sat_Div1" runat="server"></div>
  <asp:Label ID="Sat_Date" runat="server" />
  <asp:Label ID="Label8" runat="server" />
  <asp:Label ID="Label9" runat="server" />
  <asp:Label ID="Label10" runat="server" />
  <div id="Total_Div2" runat="server"></div>
  <asp:Label ID="lbl_ChgTotal" runat="server" />
  <asp:Label ID="lbl_NonChgTotal" runat="server" />
  <asp:Label ID="lbl_IntTotal" runat="server" />
  <div id="Sun_Div2" runat="server"></div>
  <asp:Label ID="lbl_ChgTotal_SUN" runat="server" />
  <asp:Label ID="lbl_NonChgTotal_SUN" runat="server" />
  <asp:Label ID="lbl_IntTotal_SUN" runat="server" />
  <div id="Mon_Div2" runat="server"></div>
  <asp:Label ID="lbl_ChgTotal_MON" runat="server" />
  <asp:Label ID="lbl_NonChgTotal_MON" runat="server" />
  <asp:Label ID="lbl_IntTotal_MON" runat="server" />
  <div id="Tue_Div2" runat="server"></div>
  <asp:Label ID="lbl_ChgTotal_TUE" runat="server" />
  <asp:Label ID="lbl_NonChgTotal_TUE" runat="server" />
  <asp:Label ID="lbl_IntTotal_TUE" runat="server" />
  <div id="Wed_Div2" runat="server"></div>
  <asp:Label ID="lbl_ChgTotal_WED" runat="server" />
  <asp:Label ID="lbl_NonChgTotal_WED" runat="server" />
  <asp:Label ID="lbl_IntTotal_WED" runat="server" />
  <div id="Thu_Div2" runat="server"></div>
  <asp:Label ID="lbl_ChgTotal_THU" runat="server" />
  <asp:Label ID="lbl_NonChgTotal_THU" runat="server" />
  <asp:Label ID="lbl_IntTotal_THU" runat="server" />
  <div id="Fri_Div2" runat="server"></div>
  <asp:Label ID="lbl_ChgTotal_FRI" runat="server" />
  <asp:Label ID="lbl_NonChgTotal_FRI" runat="server" />
  <asp:Label ID="lbl_IntTotal_FRI" runat="server" />
  <div id="Sat_Div2" runat="server"></div>
  <asp:Label ID="lbl_ChgTotal_SAT" runat="server" />
  <asp:Label ID="lbl_NonChgTotal_SAT" runat="server" />
  <asp:Label ID="lbl_IntTotal_SAT" runat="server" />
  <asp:Label ID="Label11" runat="server" />
  <asp:Label ID="Label12" runat="server" />
  <asp:Label ID="Label13" runat="server" />
  <div id="Total_Div3" runat="server"></div>
  <asp:Label ID="Hrs_Entered_Total" runat="server" />
  <asp:Label ID="Hrs_Req_Total" runat="server" />
  <asp:Label ID="Hrs_Rem_Total" runat="server" />
  <div id="Sun_Div3" runat="server"></div>
  <asp:Label ID="Hrs_Entered_SUN" runat="server" />
  <asp:Label ID="Hrs_Req_SUN" runat="server" />
  <asp:Label ID="Hrs_Rem_SUN" runat="server" />
  <div id="Mon_Div3" runat="server"></div>
  <asp:Label ID="Hrs_Entered_MON" runat="server" />
  <asp:Label ID="Hrs_Req_MON" runat="server" />
  <asp:Label ID="Hrs_Rem_MON" runat="server" />
  <div id="Tue_Div3" runat="server"></div>
  <asp:Label ID="Hrs_Entered_TUE" runat="server" />
  <asp:Label ID="Hrs_Req_TUE" runat="server" />
  <asp:Label ID="Hrs_Rem_TUE" runat="server" />
  <div id="Wed_Div3" runat="server"></div>
  <asp:Label ID="Hrs_Entered_WED" runat="server" />
  <asp:Label ID="Hrs_Req_WED" runat="server" />
  <asp:Label ID="Hrs_Rem_WED" runat="server" />
  <div id="Thu_Div3" runat="server"></div>
  <asp:Label ID="Hrs_Entered_THU" runat="server" />
  <asp:Label ID="Hrs_Req_THU" runat="server" />
  <asp:Label ID="Hrs_Rem_THU" runat="server" />
  <div id="Fri_Div3" runat="server"></div>
  <asp:Label ID="Hrs_Entered_FRI" runat="server" />
  <asp:Label ID="Hrs_Req_FRI" runat="server" />
  <asp:Label ID="Hrs_Rem_FRI" runat="server" />
  <div id="Sat_Div3" runat="server"></div>
  <asp:Label ID="Hrs_Entered_SAT" runat="server" />
  <asp:Label ID="Hrs_Req_SAT" runat="server" />
  <asp:Label ID="Hrs_Rem_SAT" runat="server" />
  <asp:Label ID="Label14" runat="server" />
  <div id="Total_Div4" runat="server"></div>
  <asp:Label ID="Slip_Eff_Total" runat="server" />
  <div id="Sun_Div4" runat="server"></div>
  <asp:Label ID="Slip_Eff_SUN" runat="server" />
  <div id="Mon_Div4" runat="server"></div>
  <asp:Label ID="Slip_Eff_MON" runat="server" />
  <div id="Tue_Div4" runat="server"></div>
  <asp:Label ID="Slip_Eff_TUE" runat="server" />
  <div id="Wed_Div4" runat="server"></div>
  <asp:Label ID="Slip_Eff_Wed" runat="server" />
  <div id="Thu_Div4" runat="server"></div>
  <asp:Label ID="Slip_Eff_THU" runat="server" />
  <div id="Fri_Div4" runat="server"></div>
  <asp:Label ID="Slip_Eff_FRI" runat="server" />
  <div id="Sat_Div4" runat="server"></div>
  <asp:Label ID="Slip_Eff_SAT" runat="server" />
  <asp:Label ID="lbl_EmpNameAndWeekDay" runat="server" />
  <asp:Label ID="Label1" runat="server" />
  <asp:Label ID="Label19" runat="server" />
  <asp:Label ID="Label21" runat="server" />
  <asp:Label ID="lblpercentComplete" runat="server" />
  <asp:Label ID="Label23" runat="server" />
  <asp:Label ID="Label25" runat="server" />
  <asp:Label ID="Label27" runat="server" />
  <asp:Label ID="Label29" runat="server" />
  <asp:HiddenField ID="gridTE_HiddenProjectHeader" runat="server" />
  <asp:HiddenField ID="gridTE_HiddenPhaseHeader" runat="server" />
  <asp:HiddenField ID="gridTE_HiddenJobCodeHeader" runat="server" />
  <asp:HiddenField ID="Hidden_TEID" runat="server" />
  <asp:HiddenField ID="Hidden_modified_by_id" runat="server" />
  <asp:HiddenField ID="gridTE_HiddenuserID" runat="server" />
  <asp:HiddenField ID="HiddenTE_UpdateType" runat="server" />
  <asp:HiddenField ID="Hidden_Tax1" runat="server" />
  <asp:Label ID="lblSunday" runat="server" />
  <asp:Label ID="lblMonday" runat="server" />
  <asp:Label ID="lblTuesday" runat="server" />
  <asp:Label ID="lblWednesday" runat="server" />
  <asp:Label ID="lblThursday" runat="server" />
  <asp:Label ID="lblFriday" runat="server" />
  <asp:Label ID="lblSaturday" runat="server" />
  <div id="entry">
    <asp:HiddenField ID="HiddenContextDayDate" runat="server" />
    Date <asp:TextBox ID="txtSlipDateheader" runat="server" />
    Project <asp:TextBox ID="txtProjectHeader" runat="server" />
    Phase <asp:TextBox ID="txtPhaseHeader" runat="server" />
    Job code <asp:TextBox ID="txtJobCodeHeader" runat="server" />
    Task <asp:TextBox ID="txttask" runat="server" />
    Description <asp:TextBox ID="txtDescriptionHeader" runat="server" />
    Charge <asp:CheckBox ID="chkChargeHeader" runat="server" />
    Hours <asp:TextBox ID="txtHoursHeader" runat="server" />
    <asp:ImageButton ID="btnNew" runat="server" AlternateText="Save" />
  </div>
  <asp:GridView ID="gridTE" runat="server" AutoGenerateColumns="false" DataKeyNames="time_expense_id">
    <Columns>
      <asp:TemplateField>
        <ItemTemplate><asp:HiddenField ID="SlipID" runat="server" /><a href="#" onclick="fpEditSlip(this, '<%# Eval("project_id") %>', '<%# Eval("phase_id") %>', '<%# Eval("job_code_id") %>', '<%# Eval("task_id") %>', '<%# Eval("clc_display_taskname") %>', '<%# Eval("tedesc") %>'); return false;">Edit</a></ItemTemplate>
      </asp:TemplateField>
      <asp:BoundField DataField="Slip_Date" HeaderText="Date" />
      <asp:BoundField DataField="EmpName" HeaderText="Employee" />
      <asp:BoundField DataField="clc_project_number" HeaderText="Project #" />
      <asp:BoundField DataField="clc_project_name" HeaderText="Project" />
      <asp:BoundField DataField="clc_display_phasename" HeaderText="Phase" />
      <asp:BoundField DataField="job_code_name" HeaderText="Job code" />
      <asp:BoundField DataField="Description" HeaderText="Description" />
      <asp:BoundField DataField="Charge" HeaderText="Charge" />
      <asp:BoundField DataField="Hours" HeaderText="Hours" DataFormatString="{0:0.00}" />
      <asp:TemplateField>
        <ItemTemplate><asp:LinkButton ID="lnkDelete" runat="server" Text="Delete" CommandName="fp_DeleteTE" CommandArgument='<%# Eval("time_expense_id") %>' /></ItemTemplate>
      </asp:TemplateField>
    </Columns>
  </asp:GridView>
  <asp:Label ID="lbltotaltxt" runat="server" Text="Total" />
  <asp:TextBox ID="txttotaltime" runat="server" />
</form>
<script type="text/javascript">
  teTypeAhead('txtProjectHeader', 'gridTE_HiddenProjectHeader', 'PROJECT_AJAX', teValueOf('gridTE_HiddenuserID'));
  teTypeAhead('txtPhaseHeader', 'gridTE_HiddenPhaseHeader', 'Project_Phase_ajax', teValueOf('gridTE_HiddenProjectHeader'));
  teTypeAhead('txtJobCodeHeader', 'gridTE_HiddenJobCodeHeader', 'ProjectJob_Code_ajax', teValueOf('gridTE_HiddenPhaseHeader'));
  // A task of the project: the slip is saved with it (Hiddenusertaskfortask).
  teTypeAhead('txttask', 'Hiddentask', 'ProjectJob_Task', teValueOf('gridTE_HiddenProjectHeader'));
  document.getElementById('txttask').addEventListener('change', function () {
    document.getElementById('Hiddenusertaskfortask').value = document.getElementById('Hiddentask').value ? '1' : '0';
  });
  // Edit: the row's slip goes into the entry line and Save updates it (Hidden_TEID).
  function fpEditSlip(link, project, phase, jobCode, task, taskName, description) {
    var r = link.parentNode; while (r.tagName != 'TR') r = r.parentNode;
    var cell = function (i) { return r.cells[i].innerText.trim(); };
    var set = function (id, value) { document.getElementById(id).value = value; };
    document.getElementById('Hidden_TEID').value = r.querySelector('input[type=hidden]').value;
    set('HiddenTE_UpdateType', 'EDIT');
    set('txtSlipDateheader', cell(1));
    set('txtProjectHeader', cell(4)); set('gridTE_HiddenProjectHeader', project);
    set('txtPhaseHeader', cell(5)); set('gridTE_HiddenPhaseHeader', phase); set('hdnOldPhaseID', phase);
    set('txtJobCodeHeader', cell(6)); set('gridTE_HiddenJobCodeHeader', jobCode);
    set('txttask', taskName); set('Hiddenusertaskfortask', task ? '1' : '0');
    document.getElementById('Hiddentask').value = task;
    set('txtDescriptionHeader', description);
    document.getElementById('chkChargeHeader').checked = cell(8) == '1';
    set('txtHoursHeader', cell(9));
  }
</script>
</body>
</html>
