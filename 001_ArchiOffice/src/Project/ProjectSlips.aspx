<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.ProjectSlips" %>
<!DOCTYPE html>
<%-- The project's Slips tab (ProjectDetails.aspx, project in Session("pid")): time by team member,
     expenses by expense type, budget and actual hours by phase (sub-phases in the numbered inner
     grids), expenses by phase; "New slip" opens the slip page for this project. --%>
<html>
<head id="Head1" runat="server"><title>Project Slips</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script><style>.hide { display: none; }</style>
<script type="text/javascript">
  // The slips below (ProjectSlipsFilters.aspx) follow the team member or phase picked here.
  function RefreshbottomGrid() { var f = window.frames['frameSlips']; if (f && f.__doPostBack) f.__doPostBack('RefreshGrid', ''); }
  function clearFilters(side) { RefreshbottomGrid(); }
</script>
</head>
<body>
<form id="form1" runat="server">
  <div id="divMessage"></div>
  <div id="Div_TopToolbar" runat="server">
    <asp:Label ID="lblSlipType" runat="server" Text="Show" />
    <asp:RadioButton ID="radTime" runat="server" GroupName="SlipType" Text="Time" Checked="true" />
    <asp:RadioButton ID="radExpense" runat="server" GroupName="SlipType" Text="Expense" />
    <asp:CheckBox ID="chkSlipRequireApproval" runat="server" AutoPostBack="true" Text="Slips require approval" />
    <asp:LinkButton ID="lnknew" runat="server" Text="New slip" />
  </div>
  <asp:GridView ID="gridEmployee" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:TemplateField><ItemTemplate><%# Container.DataItemIndex + 1 %></ItemTemplate></asp:TemplateField>
      <asp:BoundField DataField="user_id" ItemStyle-CssClass="hide" HeaderStyle-CssClass="hide" />
      <asp:TemplateField HeaderText="Team member">
        <ItemTemplate><asp:LinkButton ID="userName" runat="server" CommandName="Select" Text='<%# Eval("clc_user_name") %>' /></ItemTemplate>
      </asp:TemplateField>
      <asp:BoundField DataField="hours" HeaderText="Hours" DataFormatString="{0:0.00}" />
      <asp:TemplateField HeaderText="Amount">
        <ItemTemplate><asp:Label ID="lblEmployeeTimeAmount" runat="server" Text='<%# Eval("total", "{0:0.00}") %>' /></ItemTemplate>
      </asp:TemplateField>
    </Columns>
  </asp:GridView>
  <asp:GridView ID="gridexpense" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:TemplateField><ItemTemplate><%# Container.DataItemIndex + 1 %></ItemTemplate></asp:TemplateField>
      <asp:BoundField DataField="account_code_id" ItemStyle-CssClass="hide" HeaderStyle-CssClass="hide" />
      <asp:ButtonField DataTextField="clc_slip_code" HeaderText="Expense type" CommandName="Select" />
      <asp:BoundField DataField="hours" HeaderText="Qty" DataFormatString="{0:0.00}" />
      <asp:TemplateField HeaderText="Amount">
        <ItemTemplate><asp:Label ID="lblEmployeeExpenseAmount" runat="server" Text='<%# Eval("total", "{0:0.00}") %>' /></ItemTemplate>
      </asp:TemplateField>
    </Columns>
  </asp:GridView>
  <asp:LinkButton ID="lnkclearfilterleft" runat="server" Text="All team members" />
  <asp:Image ID="ImageButton1" runat="server" AlternateText="Expand" />
  <asp:Image ID="ImageButton4" runat="server" AlternateText="Collapse" />
  <asp:Label ID="lblExpenseTotal" runat="server" />
  <asp:GridView ID="gridHours" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:TemplateField HeaderText="Phase">
        <ItemTemplate>
          <%# Eval("phase_name") %>
          <asp:Label ID="lblHoursTimeBudget" runat="server" Text='<%# Eval("clc_budget_hours", "{0:0.00}") %>' />
          <asp:Label ID="lblHoursTimeActual" runat="server" Text='<%# Eval("clc_actual_hours", "{0:0.00}") %>' />
          <asp:Label ID="lblHoursTimeRem" runat="server" Text='<%# Eval("clc_variance_hours", "{0:0.00}") %>' />
          <asp:GridView ID="gridHours1" runat="server" AutoGenerateColumns="false" ShowHeader="false" OnRowDataBound="gridHoursN_RowBound">
            <Columns>
              <asp:TemplateField>
                <ItemTemplate>
                  <%# Eval("phase_name") %>
                  <asp:Label ID="lblHoursTimeBudget" runat="server" Text='<%# Eval("clc_budget_hours", "{0:0.00}") %>' />
                  <asp:Label ID="lblHoursTimeActual" runat="server" Text='<%# Eval("clc_actual_hours", "{0:0.00}") %>' />
                  <asp:Label ID="lblHoursTimeRem" runat="server" Text='<%# Eval("clc_variance_hours", "{0:0.00}") %>' />
                  <asp:GridView ID="gridHours2" runat="server" AutoGenerateColumns="true" ShowHeader="false" />
                </ItemTemplate>
              </asp:TemplateField>
            </Columns>
          </asp:GridView>
        </ItemTemplate>
      </asp:TemplateField>
    </Columns>
  </asp:GridView>
  <asp:GridView ID="gridphaseexpense" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:TemplateField><ItemTemplate><%# Container.DataItemIndex + 1 %></ItemTemplate></asp:TemplateField>
      <asp:BoundField DataField="project_phase_id" ItemStyle-CssClass="hide" HeaderStyle-CssClass="hide" />
      <asp:TemplateField HeaderText="Phase">
        <ItemTemplate>
          <%# Eval("phase_name") %>
          <asp:Label ID="lblTETotal" runat="server" Text='<%# Eval("clc_expenses", "{0:0.00}") %>' />
          <asp:GridView ID="gridphaseexpense1" runat="server" AutoGenerateColumns="false" ShowHeader="false" OnRowDataBound="gridphaseexpenseN_RowBound">
            <Columns>
              <asp:TemplateField>
                <ItemTemplate>
                  <%# Eval("phase_name") %> <%# Eval("clc_expenses", "{0:0.00}") %>
                  <asp:Label ID="lblHoursTimeBudget" runat="server" /><asp:Label ID="lblHoursTimeActual" runat="server" /><asp:Label ID="lblHoursTimeRem" runat="server" />
                  <asp:GridView ID="gridphaseexpense2" runat="server" AutoGenerateColumns="true" ShowHeader="false" />
                </ItemTemplate>
              </asp:TemplateField>
            </Columns>
          </asp:GridView>
        </ItemTemplate>
      </asp:TemplateField>
    </Columns>
  </asp:GridView>
  <asp:LinkButton ID="lnkclearfilterright" runat="server" Text="All phases" />
  <iframe id="frameSlips" name="frameSlips" src="ProjectSlipsFilters.aspx" width="100%" height="400"></iframe>
  <asp:HiddenField ID="hdnuserid" runat="server" />
  <asp:HiddenField ID="hdnphaseid" runat="server" />
  <asp:HiddenField ID="hdnSliptype" runat="server" />
  <asp:HiddenField ID="hdnParentID" runat="server" />
  <asp:Panel ID="crInfocontainer" runat="server">
    <asp:HiddenField ID="CrSymbol" runat="server" />
    <asp:HiddenField ID="CrDecimalSeperator" runat="server" />
    <asp:HiddenField ID="CrGroupSeperator" runat="server" />
    <asp:HiddenField ID="crTestValue" runat="server" />
    <asp:HiddenField ID="AODateFormat" runat="server" />
  </asp:Panel>
  <asp:HiddenField ID="hdnviewslipvalue" runat="server" />
  <asp:Panel ID="sysInfocontainer" runat="server">
    <asp:HiddenField ID="sysDecimalSeperator" runat="server" />
    <asp:HiddenField ID="sysGroupSeperator" runat="server" />
    <asp:HiddenField ID="sysTestValue" runat="server" />
    <asp:HiddenField ID="sysSymbol" runat="server" />
  </asp:Panel>
</form>
</body>
</html>
