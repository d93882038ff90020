<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.Dashboard" %>
<%@ Register TagPrefix="uc" TagName="DateTimeRangeSelector" Src="~/DateTimeRangeSelector.ascx" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Dashboard</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script>
<style>.hide { display: none; } .dashtitle { cursor: pointer; font-weight: bold; } .collapsed > :not(.dashtitle) { display: none; }</style>
<script type="text/javascript">
  function aoAjax(query, done) {
    var x = new XMLHttpRequest();
    x.open("GET", "../AOAjax.ashx?CustomCall=" + query, true);
    x.onload = function () { if (done) done(x.responseText); };
    x.send();
  }
  // A to-do's Done box: marks the event done (fp_CompleteTask splits "id,number,name,project id") and shows the list again.
  function CompleteToDo(chk, eventId, projectNumber, projectName, projectId) {
    if (!chk.checked) return false;
    PageMethods.fp_CompleteTask([eventId, projectNumber, projectName, projectId].join(","), function () { location.href = location.pathname; });
    return true;
  }
  // A panel's box shows or hides the panel and is kept in the user's home rows.
  var dashPanels = ["TE", "AandM", "ToDo", "News", "Contacts", "Projects", "ProjectsPerformance", "ConnectedUsers", "Invoicing", "Profitability", "AR", "Realization", "TEChart", "Hours", "Payments"];
  function ShowPanel(name) {
    var box = document.getElementById("chk" + name);
    document.getElementById("panel_" + name).style.display = !box || box.checked ? "" : "none";
  }
  document.addEventListener("change", function (e) {
    var name = e.target.id.replace(/^chk/, "");
    if (dashPanels.indexOf(name) < 0) return;
    ShowPanel(name);
    aoAjax("SaveDashboardSettings&chk_id=" + e.target.id + "&flag_checked=" + (e.target.checked ? 1 : 0));
  });
  // A panel's title folds it; the Dashboard's state is the list of folded panels.
  function TogglePanel(title) {
    title.parentNode.classList.toggle("collapsed");
    var folded = Array.prototype.map.call(document.querySelectorAll(".dashpanel.collapsed"), function (p) { return p.id; });
    document.getElementById("hdnDashboardState").value = folded.join(",");
    aoAjax("SaveDashboardState&paramValue=" + encodeURIComponent(folded.join(",")));
  }
  window.addEventListener("load", function () {
    for (var i = 0; i < dashPanels.length; i++) ShowPanel(dashPanels[i]);
    var folded = document.getElementById("hdnDashboardState").value.split(",");
    for (var i = 0; i < folded.length; i++) if (document.getElementById(folded[i])) document.getElementById(folded[i]).classList.add("collapsed");
  });
  // A chart's Filters link: the chart's saved filters fill the filter boxes; Save posts them for that chart.
  function OpenChartFilters(chartId, flagField) {
    document.getElementById("hdnFilters_Invoicing").value = flagField == "hdnFilters_Invoicing" ? "True" : "";
    document.getElementById("hdnFilters_Profitability").value = flagField == "hdnFilters_Profitability" ? "True" : "";
    document.getElementById("hdnFilters_AR").value = flagField == "hdnFilters_AR" ? "True" : "";
    document.getElementById("hdnFilters_TE").value = flagField == "hdnFilters_TE" ? "True" : "";
    document.getElementById("hdnFilters_Hrs").value = flagField == "hdnFilters_Hrs" ? "True" : "";
    document.getElementById("hdnFilters_Realization").value = flagField == "hdnFilters_Realization" ? "True" : "";
    document.getElementById("hdnFilters_Payments").value = flagField == "hdnFilters_Payments" ? "True" : "";
    document.getElementById("hdnFilters_ProjPerformance").value = flagField == "hdnFilters_ProjPerformance" ? "True" : "";
    document.getElementById("hdn_charId").value = chartId;
    // The performance, invoicing, profitability and receivables charts filter by principals (chkPrincipalPP), the others by any user.
    var byPrincipal = /^(00000000-0000-0000-0000-000000000000|DE8315BC-5331-4B88-BAF3-D5A51A4C8D3D|969EA518-5D3C-4FC1-AAF7-629D435A1206|3B3B98B5-875A-40C0-8699-CFB5E29BA0A7)$/i.test(chartId);
    [["chkPrincipalPP", byPrincipal], ["chkPrincipal", !byPrincipal]].forEach(function (l) { var e = document.getElementById(l[0]); if (e) e.style.display = l[1] ? "" : "none"; });
    aoAjax("GetDashboardFilters&chart_id=" + chartId + "&form_name=Dashboard", function (text) {
      var row = text == "0" ? {} : JSON.parse(text).DashboardChartFilters[0];
      var tick = function (listId, values) {
        var list = (values || "").toLowerCase().split(","), boxes = document.querySelectorAll("#" + listId + " input");
        for (var i = 0; i < boxes.length; i++) boxes[i].checked = list.indexOf(boxes[i].parentNode.getAttribute("ID").toLowerCase()) >= 0;
      };
      tick("chkPrincipal", row.userfilter); tick("chkPrincipalPP", row.userfilter);
      tick("chkDepartment", row.departmentfilter); tick("chkLeader", row.leaderFilter);
      document.getElementById("chkExcludeCM").checked = row.flagExcludeCurMonth == 1;
      document.getElementById("chkActiveProjects").checked = row.flagActiveProjects == 1;
      // The saved range and its dates (a JSON date, shown in the AODateFormat), and the charge and reimbursable choices.
      var day = function (v) {
        if (!v) return "";
        var d = new Date(parseInt(v.match(/-?\d+/)[0], 10)), two = function (n) { return (n < 10 ? "0" : "") + n; };
        return (document.getElementById("ChartsDateRange_AODateFormat").value || "MM/DD/YYYY").replace("DD", two(d.getDate())).replace("MM", two(d.getMonth() + 1)).replace("YYYY", d.getFullYear());
      };
      document.getElementById("ChartsDateRange_ddlrange").value = row.filter_range || "-None-";
      document.getElementById("ChartsDateRange_txtfromdate").value = day(row.dateFrom);
      document.getElementById("ChartsDateRange_txttodate").value = day(row.dateTo);
      document.getElementById("rdlCharge_" + (row.ChargeStatus == null ? 2 : row.ChargeStatus)).checked = true;
      document.getElementById("rdlReimbursable_" + (row.reimbStatus == null ? 2 : row.reimbStatus)).checked = true;
      document.getElementById("pnlChartFilters").style.display = "";
    });
    return false;
  }
</script>
</head>
<body>
<form id="form1" runat="server">
<asp:ScriptManager ID="ScriptManager1" runat="server" EnablePageMethods="true" />
  <div id="nav">
    <a href="../Contact/ContactList.aspx">Contacts</a> | <a href="../Project/ProjectList.aspx">Projects</a> |
    <a href="../Cal/CalendarDetailView.aspx?Page=Calendar">Calendar</a> | <a href="../TimeExpense/TimeAndExpense.aspx?Page=Time">Time &amp; Expense</a> |
    <a href="../Billing/Billing.aspx">Billing</a> | <a href="../ListForms/DocumentList.aspx">Documents</a> |
    <a href="ReportCenter.aspx?LoadApp=REPORTCENTER">Report Center</a> | <a href="../Preference/Preference.aspx?Page=Preference">Preferences</a> |
    <a href="../Search/BillingSearch.aspx">Find invoices</a> | <a href="../Search/TransactionSearch.aspx">Find payments</a> |
    <a href="../Sync/SyncOptions.aspx">Sync</a> | <a href="../Default.aspx?loginaction=destroy">Log out</a>
  </div>
  <div id="info" runat="server"></div>
  <asp:Label ID="lblMainMessage" runat="server" />
  <asp:Panel ID="pnlBottom" runat="server" />
  <span id="Label5" runat="server"></span>
  <asp:CheckBox ID="chkTE" runat="server" />
  <asp:CheckBox ID="chkAandM" runat="server" />
  <asp:CheckBox ID="chkToDo" runat="server" />
  <asp:CheckBox ID="chkNews" runat="server" />
  <asp:CheckBox ID="chkContacts" runat="server" />
  <asp:CheckBox ID="chkProjects" runat="server" />
  <asp:CheckBox ID="chkProjectsPerformance" runat="server" />
  <asp:CheckBox ID="chkConnectedUsers" runat="server" />
  <asp:CheckBox ID="chkInvoicing" runat="server" />
  <asp:CheckBox ID="chkProfitability" runat="server" />
  <asp:CheckBox ID="chkAR" runat="server" />
  <asp:CheckBox ID="chkRealization" runat="server" />
  <asp:CheckBox ID="chkTEChart" runat="server" />
  <asp:CheckBox ID="chkHours" runat="server" />
  <asp:CheckBox ID="chkPayments" runat="server" />
  <div class="dashpanel" id="panel_News"><div class="dashtitle" onclick="TogglePanel(this);">News</div>
  <asp:DataList ID="DL_NewsAndUpdates" runat="server"><ItemTemplate><%# Eval("NewsText") %></ItemTemplate></asp:DataList>
  </div>
  <div class="dashpanel" id="panel_Contacts"><div class="dashtitle" onclick="TogglePanel(this);">Contacts</div>
  <span id="Label7" runat="server"></span>
  <asp:LinkButton ID="LinkButton1" runat="server" Text="New contact" OnClientClick="location.href='../Contact/ContactEdit.aspx?Page=Contact'; return false;" />
  <asp:LinkButton ID="LinkButton3" runat="server" Text="Contact list" OnClientClick="location.href='../Contact/ContactList.aspx?Page=Contact'; return false;" />
  <asp:LinkButton ID="LinkButton2" runat="server" Text="Find contacts" OnClientClick="location.href='../Search/ContactSearch.aspx?Page=Contact'; return false;" />
  <asp:GridView ID="grid_Contacts" runat="server" AutoGenerateColumns="false" AllowSorting="true" CssClass="grid">
    <Columns>
      <asp:BoundField DataField="contact_id" HeaderText="ID" SortExpression="contact_id"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundField>
      <asp:BoundField DataField="contact_name" HeaderText="Contact" SortExpression="contact_name" />
      <asp:BoundField DataField="company_name" HeaderText="Company" SortExpression="company_name" />
    </Columns>
  </asp:GridView>
  <div id="divInfoContacts" runat="server"></div>
  </div>
  <div class="dashpanel" id="panel_AandM"><div class="dashtitle" onclick="TogglePanel(this);">Appointments</div>
  <asp:TextBox ID="txt_AandM" runat="server" AutoPostBack="true" />
  <span id="Label2" runat="server"></span>
  <asp:LinkButton ID="lnk_NewAppointment" runat="server" Text="lnk_NewAppointment" OnClientClick="location.href='../Cal/CalendarDetailView.aspx?Page=Calendar&amp;SelectedTab=EventDetails&amp;pEventType=Appointment'; return false;" />
  <asp:LinkButton ID="lnk_ListAppointment" runat="server" Text="lnk_ListAppointment" OnClientClick="location.href='../Cal/EventList.aspx'; return false;" />
  <asp:LinkButton ID="lnk_FindAppointment" runat="server" Text="lnk_FindAppointment" OnClientClick="location.href='../Search/CalendarEventSearch.aspx'; return false;" />
  <asp:GridView ID="grid_Appointments_Dashboard" runat="server" AutoGenerateColumns="false" AllowSorting="true" CssClass="grid">
    <Columns>
      <asp:BoundField DataField="event_id" HeaderText="ID" SortExpression="event_id"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundField>
      <asp:BoundField DataField="start_datetime" HeaderText="Start" SortExpression="start_datetime" />
      <asp:BoundField DataField="project_number" HeaderText="Project #" SortExpression="project_number" />
      <asp:BoundField DataField="project_name" HeaderText="Project Name" SortExpression="project_name" />
      <asp:BoundField DataField="name" HeaderText="Event" SortExpression="name" />
    </Columns>
  </asp:GridView>
  <div id="divInfoAppointments" runat="server"></div>
  <asp:Label ID="lblTotalEvents" runat="server" />
  <asp:Label ID="lblTotalEventsDisplay" runat="server" />
  </div>
  <div class="dashpanel" id="panel_Invoicing"><div class="dashtitle" onclick="TogglePanel(this);">Invoicing</div>
  <span id="Label3" runat="server"></span>
  <iframe id="frameInv" runat="server" src="Invoicing.aspx"></iframe>
  <a href="#" onclick="return OpenChartFilters('DE8315BC-5331-4B88-BAF3-D5A51A4C8D3D', 'hdnFilters_Invoicing');">Filters</a>
  </div>
  <div class="dashpanel" id="panel_AR"><div class="dashtitle" onclick="TogglePanel(this);">Accounts receivable</div>
  <span id="Label6" runat="server"></span>
  <iframe id="frameAR" runat="server" src="AR_Chart.aspx"></iframe>
  <a href="#" onclick="return OpenChartFilters('3B3B98B5-875A-40C0-8699-CFB5E29BA0A7', 'hdnFilters_AR');">Filters</a>
  </div>
  <div class="dashpanel" id="panel_Hours"><div class="dashtitle" onclick="TogglePanel(this);">Hours</div>
  <span id="Label11" runat="server"></span>
  <iframe id="frameHR" runat="server"></iframe>
  </div>
  <div class="dashpanel" id="panel_TEChart"><div class="dashtitle" onclick="TogglePanel(this);">Time &amp; expense chart</div>
  <span id="Label12" runat="server"></span>
  <iframe id="frameTE" runat="server" src="cht_time_expense.aspx"></iframe>
  <a href="#" onclick="return OpenChartFilters('281CD783-2A42-4F31-ADAB-7F29CC6C61CA', 'hdnFilters_TE');">Filters</a>
  </div>
  <div class="dashpanel" id="panel_TE"><div class="dashtitle" onclick="TogglePanel(this);">Time &amp; expense</div>
  <asp:TextBox ID="txt_TEDate" runat="server" AutoPostBack="true" />
  <span id="lblcurrentform" runat="server"></span>
  <asp:LinkButton ID="lnk_NewTE" runat="server" Text="lnk_NewTE" OnClientClick="location.href='../TimeExpense/TimeAndExpense.aspx?Page=Time'; return false;" />
  <asp:LinkButton ID="lnk_ListTE" runat="server" Text="lnk_ListTE" />
  <asp:LinkButton ID="lnk_FindTE" runat="server" Text="lnk_FindTE" OnClientClick="location.href='../Search/TimeSearch.aspx'; return false;" />
  <asp:GridView ID="grid_TimeAndExpense_Dashboard" runat="server" AutoGenerateColumns="false" AllowSorting="true" CssClass="grid">
    <Columns>
      <asp:BoundField DataField="time_expense_id" HeaderText="ID" SortExpression="time_expense_id"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundField>
      <asp:BoundField DataField="project_number" HeaderText="Project #" SortExpression="project_number" />
      <asp:BoundField DataField="project_name" HeaderText="Project Name" SortExpression="project_name" />
      <asp:BoundField DataField="hours" HeaderText="Hours" SortExpression="hours" />
      <asp:BoundField DataField="total_with_tax" HeaderText="Expense" SortExpression="total_with_tax" />
    </Columns>
  </asp:GridView>
  <div id="divInfoTE" runat="server"></div>
  <asp:Label ID="lblTotalsTE" runat="server" />
  <asp:Label ID="lblTotalHrs" runat="server" />
  <asp:Label ID="lblTotalExp" runat="server" />
  </div>
  <div class="dashpanel" id="panel_Projects"><div class="dashtitle" onclick="TogglePanel(this);">Projects</div>
  <span id="Label8" runat="server"></span>
  <asp:LinkButton ID="LinkButton4" runat="server" Text="New project" OnClientClick="window.open('../Project/ProjectAddNewProject.aspx?p_name=Project','newproj','height=600,width=800'); return false;" />
  <asp:LinkButton ID="LinkButton6" runat="server" Text="Project list" OnClientClick="location.href='../Project/ProjectList.aspx'; return false;" />
  <asp:LinkButton ID="LinkButton5" runat="server" Text="Find projects" OnClientClick="location.href='../Search/ProjectSearch.aspx'; return false;" />
  <asp:GridView ID="grid_Projects" runat="server" AutoGenerateColumns="false" AllowSorting="true" CssClass="grid">
    <Columns>
      <asp:BoundField DataField="project_id" HeaderText="ID" SortExpression="project_id"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundField>
      <asp:BoundField DataField="project_number" HeaderText="Project #" SortExpression="project_number" />
      <asp:BoundField DataField="project_name" HeaderText="Project Name" SortExpression="project_name" />
      <asp:BoundField DataField="description" HeaderText="Type" SortExpression="description" />
    </Columns>
  </asp:GridView>
  <div id="divInfoProjects" runat="server"></div>
  </div>
  <div class="dashpanel" id="panel_ToDo"><div class="dashtitle" onclick="TogglePanel(this);">To do</div>
  <asp:TextBox ID="txt_TodoDate" runat="server" AutoPostBack="true" />
  <span id="Label1" runat="server"></span>
  <asp:LinkButton ID="lnk_NewToDo" runat="server" Text="lnk_NewToDo" OnClientClick="location.href='../Cal/CalendarDetailView.aspx?Page=Calendar&amp;SelectedTab=EventDetails&amp;pEventType=To%20Do'; return false;" />
  <asp:LinkButton ID="lnk_ListToDo" runat="server" Text="lnk_ListToDo" OnClientClick="location.href='../ListForms/TaskList.aspx'; return false;" />
  <asp:LinkButton ID="lnk_FindToDo" runat="server" Text="lnk_FindToDo" OnClientClick="location.href='../Search/ChecklistTaskSearch.aspx'; return false;" />
  <asp:GridView ID="grid_ToDo_Dashboard" runat="server" AutoGenerateColumns="false" AllowSorting="true" CssClass="grid">
    <Columns>
      <asp:BoundField DataField="event_id" HeaderText="ID" SortExpression="event_id"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundField>
      <asp:BoundField DataField="project_number" HeaderText="Project #" SortExpression="project_number" />
      <asp:BoundField DataField="project_name" HeaderText="Project Name" SortExpression="project_name" />
      <asp:BoundField DataField="name" HeaderText="To Do" SortExpression="name" />
      <asp:BoundField DataField="project_id" HeaderText="Project ID" SortExpression="project_id"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundField>
      <asp:TemplateField HeaderText="Done"><ItemTemplate><asp:CheckBox ID="chk_Status" runat="server" /></ItemTemplate></asp:TemplateField>
    </Columns>
  </asp:GridView>
  <div id="divInfoToDo" runat="server"></div>
  <asp:Label ID="lblTotalsToDo" runat="server" />
  <asp:Label ID="lblTotalsToDoDisplay" runat="server" />
  </div>
  <div class="dashpanel" id="panel_Profitability"><div class="dashtitle" onclick="TogglePanel(this);">Profitability</div>
  <span id="Label4" runat="server"></span>
  <iframe id="frameProfitability" runat="server" src="Profitability.aspx"></iframe>
  <a href="#" onclick="return OpenChartFilters('969EA518-5D3C-4FC1-AAF7-629D435A1206', 'hdnFilters_Profitability');">Filters</a>
  </div>
  <div class="dashpanel" id="panel_Realization"><div class="dashtitle" onclick="TogglePanel(this);">Realization</div>
  <span id="Label9" runat="server"></span>
  <iframe id="frameRealization" runat="server" src="Realisation.aspx"></iframe>
  <a href="#" onclick="return OpenChartFilters('1987C174-A270-481B-851C-950A984BC779', 'hdnFilters_Realization');">Filters</a>
  </div>
  <div class="dashpanel" id="panel_ProjectsPerformance"><div class="dashtitle" onclick="TogglePanel(this);">Project performance</div>
  <span id="Label10" runat="server"></span>
  <asp:GridView ID="grid_project_performance" runat="server" AutoGenerateColumns="false" AllowSorting="true" CssClass="grid">
    <Columns>
      <asp:BoundField DataField="project_id" HeaderText="ID" SortExpression="project_id"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundField>
      <asp:BoundField DataField="project_name" HeaderText="Project" SortExpression="project_name" />
      <asp:BoundField DataField="iNetAmountCash" HeaderText="Received" SortExpression="iNetAmountCash" />
      <asp:BoundField DataField="iTotalCost" HeaderText="Cost" SortExpression="iTotalCost" />
      <asp:BoundField DataField="iProfitCash" HeaderText="Profit" SortExpression="iProfitCash" />
      <asp:BoundField DataField="iPctProfitCash" HeaderText="Profit %" SortExpression="iPctProfitCash" />
    </Columns>
  </asp:GridView>
  <a href="#" onclick="return OpenChartFilters('00000000-0000-0000-0000-000000000000', 'hdnFilters_ProjPerformance');">Filters</a>
  <div id="div5" runat="server"></div>
  </div>
  <div class="dashpanel" id="panel_ConnectedUsers"><div class="dashtitle" onclick="TogglePanel(this);">Connected users</div>
  <asp:GridView ID="grdConnectedUsers" runat="server" AutoGenerateColumns="false" AllowSorting="true" CssClass="grid">
    <Columns>
      <asp:BoundField DataField="clc_user_name" HeaderText="User" SortExpression="clc_user_name" />
      <asp:BoundField DataField="misc1" HeaderText="Computer" SortExpression="misc1" />
      <asp:BoundField DataField="misc2" HeaderText="Address" SortExpression="misc2" />
      <asp:BoundField DataField="logintime" HeaderText="Login Time" SortExpression="logintime" />
    </Columns>
  </asp:GridView>
  </div>
  <div class="dashpanel" id="panel_Payments"><div class="dashtitle" onclick="TogglePanel(this);">Payments</div>
  <span id="Label15" runat="server"></span>
  <iframe id="frmPayments" runat="server" src="Payments.aspx"></iframe>
  <a href="#" onclick="return OpenChartFilters('C369D719-AC6D-4004-96A3-5DE1B76E67B6', 'hdnFilters_Payments');">Filters</a>
  </div>
  <div id="pnlChartFilters" style="display: none">
  <asp:Label ID="lblDateRange" runat="server" />
  <uc:DateTimeRangeSelector ID="ChartsDateRange" runat="server" />
  <asp:CheckBox ID="chkExcludeCM" runat="server" />
  <asp:Label ID="lblPrincipal" runat="server" />
  <asp:TextBox ID="txtPrincipal" runat="server" />
  <asp:CheckBoxList ID="chkPrincipal" runat="server" />
  <asp:CheckBoxList ID="chkPrincipalPP" runat="server" />
  <asp:CheckBoxList ID="chkDepartment" runat="server" />
  <asp:Label ID="lblDepartment" runat="server" />
  <asp:TextBox ID="txtDepartment" runat="server" />
  <asp:CheckBox ID="chkActiveProjects" runat="server" />
  <asp:CheckBoxList ID="chkLeader" runat="server" />
  <asp:Label ID="lblLeader" runat="server" />
  <asp:TextBox ID="txtLeader" runat="server" />
  <asp:Label ID="Label13" runat="server" />
  <asp:RadioButtonList ID="rdlCharge" runat="server"><asp:ListItem Value="0" Text="Charge" /><asp:ListItem Value="1" Text="No charge" /><asp:ListItem Value="2" Text="Both" Selected="True" /></asp:RadioButtonList>
  <asp:Label ID="Label14" runat="server" />
  <asp:RadioButtonList ID="rdlReimbursable" runat="server"><asp:ListItem Value="0" Text="Reimbursable" /><asp:ListItem Value="1" Text="Not reimbursable" /><asp:ListItem Value="2" Text="Both" Selected="True" /></asp:RadioButtonList>
  <asp:Button ID="btnSaveFilters" runat="server" Text="Save" />
  </div>
  <asp:HiddenField ID="hdnDashboardState" runat="server" />
  <asp:HiddenField ID="hdnFilters_Invoicing" runat="server" />
  <asp:HiddenField ID="hdnFilters_Profitability" runat="server" />
  <asp:HiddenField ID="hdnFilters_AR" runat="server" />
  <asp:HiddenField ID="hdnFilters_TE" runat="server" />
  <asp:HiddenField ID="hdnFilters_Hrs" runat="server" />
  <asp:HiddenField ID="hdnFilters_Realization" runat="server" />
  <asp:HiddenField ID="hdnFilters_Payments" runat="server" />
  <asp:HiddenField ID="hdn_charId" runat="server" />
  <asp:HiddenField ID="hndGrdSortExp" runat="server" />
  <asp:HiddenField ID="hdnFilters_ProjPerformance" runat="server" />
  <asp:HiddenField ID="hdnWaitTime" runat="server" />
  <asp:Panel ID="crInfocontainer" runat="server" />
  <asp:HiddenField ID="CrDecimalSeperator" runat="server" />
  <asp:HiddenField ID="CrGroupSeperator" runat="server" />
  <asp:HiddenField ID="crTestValue" runat="server" />
  <asp:HiddenField ID="CrSymbol" runat="server" />
  <asp:HiddenField ID="AODateFormat" runat="server" />
</form>
</body>
</html>
