<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.BillingTax" %>
<%@ Register TagPrefix="ao" Namespace="ArchiOffice" Assembly="ArchiOffice" %>
<!DOCTYPE html>
<html>
<head runat="server" id="Head1"><title>BillingTax</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script><style>.hide { display: none; }</style></head>
<body>
<form id="form1" runat="server">
  <div id="divMessage"></div>
  <asp:ScriptManager ID="ScriptManagerStartup" runat="server" />
  <asp:Panel ID="pnlTB" runat="server" />
  <asp:ImageButton ID="cmdSave" runat="server" AlternateText="cmdSave" />
  <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
  <asp:Label ID="Label12" runat="server" />
  <asp:Panel ID="Panel1" runat="server" />
  <asp:Label ID="Label1" runat="server" />
  <asp:TextBox ID="txtFederalTaxIDNo" runat="server" />
  <asp:Label ID="Label5" runat="server" />
  <asp:TextBox ID="txtStateTaxIDNo" runat="server" />
  <asp:Label ID="Label3" runat="server" />
  <asp:DropDownList ID="ddTaxMethod" runat="server" AutoPostBack="true"><asp:ListItem Value="no_tax">No Tax</asp:ListItem><asp:ListItem Value="flat_rate">Flat Rate</asp:ListItem><asp:ListItem Value="two_rates">Two Rates</asp:ListItem><asp:ListItem Value="slip_specific">Slip Specific</asp:ListItem></asp:DropDownList>
  <asp:Panel ID="pnlFlatRate" runat="server" />
  <asp:TextBox ID="txtFlatRateLabel" runat="server" />
  <asp:TextBox ID="txtFlatRateRate" runat="server" />
  <asp:Label ID="Label13" runat="server" />
  <asp:Label ID="Label14" runat="server" />
  <asp:Label ID="Label15" runat="server" />
  <asp:Panel ID="pnlTwoRates" runat="server" />
  <asp:Label ID="Label16" runat="server" />
  <asp:Label ID="Label17" runat="server" />
  <asp:Label ID="Label18" runat="server" />
  <asp:Label ID="Label19" runat="server" />
  <asp:TextBox ID="txtTwoRatesLabel1" runat="server" />
  <asp:TextBox ID="txtTwoRatesLabel2" runat="server" />
  <asp:TextBox ID="txtTwoRatesRate1" runat="server" />
  <asp:TextBox ID="txtTwoRatesRate2" runat="server" />
  <asp:Panel ID="pnlSlip" runat="server" />
  <asp:Label ID="Label2" runat="server" />
  <asp:Label ID="Label4" runat="server" />
  <asp:Label ID="Label6" runat="server" />
  <asp:Label ID="Label7" runat="server" />
  <asp:TextBox ID="txtSlipLabel1" runat="server" />
  <asp:TextBox ID="txtSlipLabel2" runat="server" />
  <asp:TextBox ID="txtSlipRate1" runat="server" />
  <asp:TextBox ID="txtSlipRate2" runat="server" />
  <asp:CheckBox ID="chkSlipDefault1" runat="server" />
  <asp:CheckBox ID="chkSlipDefault2" runat="server" />
  <asp:Label ID="Label20" runat="server" />
  <asp:Panel ID="pnlGridTwoRates" runat="server" />
  <ao:MonoDataGrid ID="gridExpense" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundColumn DataField="pref_job_code_id"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
      <asp:BoundColumn DataField="description" HeaderText="Job Code" />
      <asp:TemplateColumn HeaderText="Tax 1"><ItemTemplate><asp:CheckBox ID="chkTaxRate1" runat="server" Checked='<%# Eval("use_tax_rate_1").ToString() == "1" || Eval("use_tax_rate_1").ToString() == "True" %>' /><asp:HiddenField ID="hdnRowChanged" runat="server" /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Tax 2"><ItemTemplate><asp:CheckBox ID="chkTaxRate2" runat="server" Checked='<%# Eval("use_tax_rate_2").ToString() == "1" || Eval("use_tax_rate_2").ToString() == "True" %>' /></ItemTemplate></asp:TemplateColumn>
    </Columns>
  </ao:MonoDataGrid>
  <asp:Panel ID="pnlGridSlip" runat="server" />
  <ao:MonoDataGrid ID="gridSlip" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundColumn DataField="pref_job_code_id"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
      <asp:BoundColumn DataField="description" HeaderText="Job Code" />
      <asp:TemplateColumn HeaderText="Rate"><ItemTemplate><asp:TextBox ID="txtTaxRate" runat="server" Text='<%# Eval("tax_rate_percent") %>' /><asp:HiddenField ID="hdnRowChanged" runat="server" /></ItemTemplate></asp:TemplateColumn>
    </Columns>
  </ao:MonoDataGrid>
  <asp:HiddenField ID="hdnBufferState" runat="server" />
</form>
</body>
</html>
