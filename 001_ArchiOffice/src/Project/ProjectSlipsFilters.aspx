<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.ProjectSlipsFilters" %>
<%@ Register TagPrefix="uc" TagName="DateTimeRangeSelector" Src="~/DateTimeRangeSelector.ascx" %>
<!DOCTYPE html>
<%-- The lower part of the project's Slips tab (in ProjectSlips.aspx's frame): the project's time
     and expense slips for the team member chosen above, by dates, slip status and invoice status;
     a slip's edit button opens it in the slip page. --%>
<html>
<head id="Head1" runat="server"><title>Project Slips</title><style>.hide { display: none; }</style></head>
<body>
<form id="form1" runat="server">
  <asp:Panel ID="pnlMain" runat="server">
    <asp:Label ID="lbldisplayEmpName" runat="server" Text="All Team Members" />
    <asp:Label ID="lbldisplayPhaseName" runat="server" />
    <div id="spanView" runat="server">
      <asp:RadioButton ID="radBasic" runat="server" GroupName="View" Text="Basic" AutoPostBack="true" Checked="true" />
      <asp:RadioButton ID="radAdditional" runat="server" GroupName="View" Text="Additional" AutoPostBack="true" />
      <asp:RadioButton ID="radBoth" runat="server" GroupName="View" Text="Both" AutoPostBack="true" />
    </div>
    Rows <asp:DropDownList ID="ddlrowsno" runat="server" AutoPostBack="true">
      <asp:ListItem Value="25" /><asp:ListItem Value="50" /><asp:ListItem Value="100" />
    </asp:DropDownList>
    Dates <uc:DateTimeRangeSelector ID="drsslip_date" runat="server" />
    Invoice status <asp:DropDownList ID="ddInvStatus" runat="server" AutoPostBack="true" />
    Slip status <asp:DropDownList ID="ddlStatus" runat="server" AutoPostBack="true" />
  </asp:Panel>
  <asp:DataGrid ID="gridDetails" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowSorting="true" ShowFooter="true" OnItemCreated="SlipTimeFooterTotals">
    <Columns>
      <asp:BoundColumn DataField="time_expense_id" ItemStyle-CssClass="hide" HeaderStyle-CssClass="hide" FooterStyle-CssClass="hide" />
      <asp:TemplateColumn>
        <ItemTemplate>
          <asp:ImageButton ID="cmd_EditTime" runat="server" AlternateText="Edit" />
          <asp:ImageButton ID="cmd_CompStatus" runat="server" ImageUrl='<%# Eval("completion_image") %>' AlternateText='<%# Eval("completion_image") %>' />
        </ItemTemplate>
      </asp:TemplateColumn>
      <asp:BoundColumn DataField="slip_date" HeaderText="Date" SortExpression="T.slip_date" DataFormatString="{0:d}" />
      <asp:BoundColumn DataField="clc_user_name" HeaderText="Employee" SortExpression="u.clc_user_name" />
      <asp:BoundColumn DataField="phase_name" HeaderText="Phase" SortExpression="pp.phase_name" />
      <asp:BoundColumn DataField="job_code_name" HeaderText="Job code" SortExpression="pjc.job_code_name" />
      <asp:BoundColumn DataField="description" HeaderText="Description" SortExpression="T.description" />
      <asp:BoundColumn DataField="hours" HeaderText="Hours" SortExpression="T.hours" DataFormatString="{0:0.00}" />
      <asp:BoundColumn DataField="bill_rate" HeaderText="Rate" SortExpression="T.bill_rate" DataFormatString="{0:0.00}" />
      <asp:BoundColumn DataField="total" HeaderText="Total" SortExpression="T.total" DataFormatString="{0:0.00}" />
    </Columns>
  </asp:DataGrid>
  <asp:DataGrid ID="gridExpense" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowSorting="true" ShowFooter="true" OnItemCreated="SlipExpenseFooterTotals">
    <Columns>
      <asp:BoundColumn DataField="time_expense_id" ItemStyle-CssClass="hide" HeaderStyle-CssClass="hide" FooterStyle-CssClass="hide" />
      <asp:TemplateColumn>
        <ItemTemplate>
          <asp:ImageButton ID="cmd_EditExpense" runat="server" AlternateText="Edit" />
          <asp:ImageButton ID="cmd_CompStatus" runat="server" ImageUrl='<%# Eval("completion_image") %>' AlternateText='<%# Eval("completion_image") %>' />
        </ItemTemplate>
      </asp:TemplateColumn>
      <asp:BoundColumn DataField="slip_date" HeaderText="Date" SortExpression="T.slip_date" DataFormatString="{0:d}" />
      <asp:BoundColumn DataField="clc_user_name" HeaderText="Employee" SortExpression="u.clc_user_name" />
      <asp:BoundColumn DataField="expense_type" HeaderText="Expense type" SortExpression="ac.name" />
      <asp:BoundColumn DataField="description" HeaderText="Description" SortExpression="T.description" />
      <asp:BoundColumn DataField="hours" HeaderText="Qty" SortExpression="T.hours" DataFormatString="{0:0.00}" />
      <asp:BoundColumn DataField="total" HeaderText="Total" SortExpression="T.total" DataFormatString="{0:0.00}" />
    </Columns>
  </asp:DataGrid>
  <asp:Label ID="lblTEHrs" runat="server" />
  <asp:Label ID="lblTETotal" runat="server" />
  <asp:Label ID="lblTESlips" runat="server" />
  <asp:HiddenField ID="hdnviewslipvalue" runat="server" />
  <asp:HiddenField ID="hdnTaskReq" runat="server" />
</form>
</body>
</html>
