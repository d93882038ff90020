<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.OptionsFrm" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>OptionsFrm</title><style>.hide { display: none; }</style>
<script type="text/javascript">
  // Continue: the cutoff dates and the invoice date as typed.
  function fpSetInvoiceDates() {
    document.getElementById('hdncutofstartdate').value = document.getElementById('cutofstartdateTxt').value;
    document.getElementById('hdncutofenddate').value = document.getElementById('cutofenddateTxt').value;
    document.getElementById('hdninvoicedate').value = document.getElementById('invoicedateTxt').value;
  }
</script></head>
<body>
<form id="form1" runat="server">
  <asp:DropDownList ID="InvoiceMethodLst" runat="server"><asp:ListItem Value="HourlyRate">Hourly Rate</asp:ListItem><asp:ListItem Value="ss">Stipulated Sum</asp:ListItem><asp:ListItem Value="mod/DPE">Multiple of DSE/DPE</asp:ListItem><asp:ListItem Value="poc">Percent of Construction</asp:ListItem><asp:ListItem Value="UnitCost">Unit Cost</asp:ListItem></asp:DropDownList>
  <asp:CheckBox ID="hourlyCapChk" runat="server" />
  <asp:Label ID="lblAmt" runat="server" />
  <asp:TextBox ID="hourlyAmountTxb" runat="server" />
  <asp:DropDownList ID="hourlySlpAdjLst" runat="server"><asp:ListItem Value="0">No Adjustment</asp:ListItem><asp:ListItem Value="1">Adjust Each Slip</asp:ListItem><asp:ListItem Value="2">Adjust Invoice</asp:ListItem></asp:DropDownList>
  <asp:Label ID="lblhAdj" runat="server" />
  <asp:DropDownList ID="hourlyAdjbyLst" runat="server"><asp:ListItem Value="0">%</asp:ListItem><asp:ListItem Value="1">$</asp:ListItem></asp:DropDownList>
  <asp:TextBox ID="hourlyAdjTxb" runat="server" />
  <asp:Label ID="Label3" runat="server" />
  <asp:DropDownList ID="hourlyApplytoLst" runat="server"><asp:ListItem Value="0">Time</asp:ListItem><asp:ListItem Value="1">Expenses</asp:ListItem><asp:ListItem Value="2">Total</asp:ListItem></asp:DropDownList>
  <asp:TextBox ID="hourlyAdjDescTxb" runat="server" />
  <asp:TextBox ID="ssamountTxb" runat="server" />
  <asp:DropDownList ID="ssAdjbyLst" runat="server"><asp:ListItem Value="0">%</asp:ListItem><asp:ListItem Value="1">$</asp:ListItem></asp:DropDownList>
  <asp:TextBox ID="ssAdjTxb" runat="server" />
  <asp:DropDownList ID="ssApplytoLst" runat="server"><asp:ListItem Value="0">Time</asp:ListItem><asp:ListItem Value="1">Expenses</asp:ListItem><asp:ListItem Value="2">Total</asp:ListItem></asp:DropDownList>
  <asp:TextBox ID="ssAdjDescTxb" runat="server" />
  <asp:CheckBox ID="modcapChk" runat="server" />
  <asp:Label ID="modAmountlbl" runat="server" />
  <asp:TextBox ID="modAmountTxb" runat="server" />
  <asp:TextBox ID="modrateTxb" runat="server" />
  <asp:DropDownList ID="modLst" runat="server" />
  <asp:DropDownList ID="modAdjLst" runat="server"><asp:ListItem Value="0">No Adjustment</asp:ListItem><asp:ListItem Value="1">Adjust Each Slip</asp:ListItem><asp:ListItem Value="2">Adjust Invoice</asp:ListItem></asp:DropDownList>
  <asp:Label ID="TextBox2" runat="server" />
  <asp:DropDownList ID="modAdjbyLst" runat="server"><asp:ListItem Value="0">%</asp:ListItem><asp:ListItem Value="1">$</asp:ListItem></asp:DropDownList>
  <asp:TextBox ID="modAdjVal" runat="server" />
  <asp:DropDownList ID="modApplytoLst" runat="server"><asp:ListItem Value="0">Time</asp:ListItem><asp:ListItem Value="1">Expenses</asp:ListItem><asp:ListItem Value="2">Total</asp:ListItem></asp:DropDownList>
  <asp:TextBox ID="modAdjDescTxb" runat="server" />
  <asp:TextBox ID="pocPercentTxb" runat="server" />
  <asp:TextBox ID="pocValueTxb" runat="server" />
  <asp:TextBox ID="pocfeeTxb" runat="server" />
  <asp:DropDownList ID="pocAdjbyLst" runat="server"><asp:ListItem Value="0">%</asp:ListItem><asp:ListItem Value="1">$</asp:ListItem></asp:DropDownList>
  <asp:TextBox ID="pocAdjTxb" runat="server" />
  <asp:DropDownList ID="pocApplyLst" runat="server"><asp:ListItem Value="0">Time</asp:ListItem><asp:ListItem Value="1">Expenses</asp:ListItem><asp:ListItem Value="2">Total</asp:ListItem></asp:DropDownList>
  <asp:TextBox ID="pocDescTxb" runat="server" />
  <asp:TextBox ID="unitcostsizeTxb" runat="server" />
  <asp:DropDownList ID="unitcostsizeLst" runat="server" />
  <asp:TextBox ID="unitcostrateTxb" runat="server" />
  <asp:DropDownList ID="unitcostRateLst" runat="server" />
  <asp:TextBox ID="unitcostamountTxb" runat="server" />
  <asp:DropDownList ID="unitcostAdjbyLst" runat="server"><asp:ListItem Value="0">%</asp:ListItem><asp:ListItem Value="1">$</asp:ListItem></asp:DropDownList>
  <asp:TextBox ID="unitcostAdjTxt" runat="server" />
  <asp:DropDownList ID="unitcostApplyLst" runat="server"><asp:ListItem Value="0">Time</asp:ListItem><asp:ListItem Value="1">Expenses</asp:ListItem><asp:ListItem Value="2">Total</asp:ListItem></asp:DropDownList>
  <asp:TextBox ID="unitcostDescTxt" runat="server" />
  <asp:DropDownList ID="pmarkupLst" runat="server"><asp:ListItem Value="0">%</asp:ListItem><asp:ListItem Value="1">$</asp:ListItem></asp:DropDownList>
  <asp:TextBox ID="expmarkupTxb" runat="server" />
  <asp:DropDownList ID="cmbShow" runat="server" />
  <asp:CheckBox ID="includeStatementChk" runat="server" />
  <asp:CheckBox ID="showretainerChk" runat="server" />
  <asp:CheckBox ID="showfeeCalculationChk" runat="server" />
  <asp:RadioButton ID="showprojectbalanceRdo" runat="server" />
  <asp:RadioButton ID="showinvoicetotalRdo" runat="server" />
  <asp:RadioButton ID="PdfRdo" runat="server" />
  <asp:RadioButton ID="rtfRdo" runat="server" />
  <asp:Button ID="ViewDraftBtn" runat="server" Text="ViewDraftBtn" />
  <asp:Button ID="DeleteDraftBtn" runat="server" Text="DeleteDraftBtn" />
  <asp:Button ID="FinalizeBtn" runat="server" Text="FinalizeBtn" />
  <asp:LinkButton ID="lnkhelp" runat="server" Text="lnkhelp" />
  <a id="lnkSaveInvOpts" runat="server" href="#">lnkSaveInvOpts</a>
  <asp:LinkButton ID="lnkfind" runat="server" Text="lnkfind" />
  <asp:LinkButton ID="lnkcmd_mylist" runat="server" Text="lnkcmd_mylist" />
  <asp:TextBox ID="invoicetitleTxt" runat="server" />
  <asp:CheckBox ID="displayattopChk" runat="server" />
  <asp:TextBox ID="invoicemessageTxt" runat="server" />
  <asp:Button ID="intrestBtn" runat="server" Text="intrestBtn" />
  <asp:Button ID="taxBtn" runat="server" Text="taxBtn" />
  <asp:Button ID="invoiceformatBtn" runat="server" Text="invoiceformatBtn" />
  <asp:Label ID="formatin" runat="server" />
  <asp:DropDownList ID="invoicetemplateLst" runat="server" />
  <asp:Label ID="Label14" runat="server" />
  <asp:TextBox ID="cutofstartdateTxt" runat="server" />
  <asp:Label ID="Label11" runat="server" />
  <asp:TextBox ID="cutofenddateTxt" runat="server" />
  <asp:Label ID="Label12" runat="server" />
  <asp:Label ID="Label13" runat="server" />
  <asp:TextBox ID="invoicedateTxt" runat="server" />
  <asp:Button ID="invoicecancelBtn" runat="server" Text="invoicecancelBtn" />
  <asp:Button ID="ContinueBtn" runat="server" Text="ContinueBtn" OnClientClick="fpSetInvoiceDates();" />
  <asp:HiddenField ID="hdncutofstartdate" runat="server" />
  <asp:HiddenField ID="hdncutofenddate" runat="server" />
  <asp:HiddenField ID="hdninvoicedate" runat="server" />
  <asp:Panel ID="pnlsliptax" runat="server" />
  <asp:DropDownList ID="ddlTaxType" runat="server"><asp:ListItem Value="no_tax">No Tax</asp:ListItem><asp:ListItem Value="flat_rate">Flat Rate</asp:ListItem><asp:ListItem Value="two_rates">Two Rates</asp:ListItem><asp:ListItem Value="slip_specific">Slip Specific</asp:ListItem></asp:DropDownList>
  <asp:Label ID="lblCstmTaxPST" runat="server" />
  <asp:TextBox ID="txtapplyPST" runat="server" />
  <asp:Label ID="lblCstmTaxGST" runat="server" />
  <asp:TextBox ID="txtapplyGST" runat="server" />
  <div id="div_TEGrid" runat="server"></div>
  <asp:GridView ID="gridDetails" runat="server" AutoGenerateColumns="true">
    <Columns>
      <asp:TemplateField><ItemTemplate><asp:TextBox ID="txtRate" runat="server" /></ItemTemplate></asp:TemplateField>
    </Columns>
  </asp:GridView>
  <asp:Button ID="btntaxdone" runat="server" Text="btntaxdone" />
  <asp:Button ID="btntaxOk" runat="server" Text="btntaxOk" />
  <asp:Panel ID="pnlMsgbox" runat="server" />
  <asp:Label ID="lblBugMsg" runat="server" />
  <asp:Button ID="pnlBtnChange" runat="server" Text="pnlBtnChange" />
  <asp:Button ID="pnlBtnBudget" runat="server" Text="pnlBtnBudget" />
  <asp:Button ID="pnlBtnCancel" runat="server" Text="pnlBtnCancel" />
  <asp:HiddenField ID="hdnBudFeeType" runat="server" />
  <asp:HiddenField ID="hdnInvMethod" runat="server" />
</form>
</body>
</html>
