<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.ProjectOptions" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>ProjectOptions</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script><style>.hide { display: none; }</style></head>
<body>
<form id="form1" runat="server">
  <asp:DropDownList ID="InvoiceMethodLst" runat="server"><asp:ListItem Value="HourlyRate">Hourly Rate</asp:ListItem><asp:ListItem Value="ss">Stipulated Sum</asp:ListItem><asp:ListItem Value="mod/DPE">Multiple of DSE/DPE</asp:ListItem><asp:ListItem Value="poc">Percent of Construction</asp:ListItem><asp:ListItem Value="UnitCost">Unit Cost</asp:ListItem></asp:DropDownList>
  <asp:Label ID="lblpercnt" runat="server" />
  <asp:TextBox ID="pocPercentTxb" runat="server" />
  <asp:Label ID="Label1" runat="server" />
  <asp:TextBox ID="pocValueTxb" runat="server" />
  <asp:Label ID="Label2" runat="server" />
  <asp:TextBox ID="pocfeeTxb" runat="server" />
  <asp:CheckBox ID="hourlyCapChk" runat="server" />
  <asp:Label ID="lblAmt" runat="server" />
  <asp:TextBox ID="hourlyAmountTxb" runat="server" />
  <asp:Label ID="Label6" runat="server" />
  <asp:TextBox ID="ssamountTxb" runat="server" />
  <asp:CheckBox ID="modcapChk" runat="server" />
  <asp:Label ID="modAmountlbl" runat="server" />
  <asp:TextBox ID="modAmountTxb" runat="server" />
  <asp:Label ID="Label7" runat="server" />
  <asp:TextBox ID="modrateTxb" runat="server" />
  <asp:Label ID="Label34" runat="server" />
  <asp:DropDownList ID="modLst" runat="server" />
  <asp:Label ID="lblunitcostl" runat="server" />
  <asp:TextBox ID="unitcostsizeTxb" runat="server" />
  <asp:DropDownList ID="unitcostsizeLst" runat="server" />
  <asp:Label ID="Label8" runat="server" />
  <asp:TextBox ID="unitcostrateTxb" runat="server" />
  <asp:DropDownList ID="unitcostRateLst" runat="server" />
  <asp:Label ID="Label9" runat="server" />
  <asp:TextBox ID="unitcostamountTxb" runat="server" />
  <asp:LinkButton ID="NewInvLnk" runat="server" Text="NewInvLnk" />
  <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
  <asp:LinkButton ID="lnkcmd_mylist" runat="server" Text="lnkcmd_mylist" />
  <asp:LinkButton ID="lnkfind" runat="server" Text="lnkfind" />
  <asp:LinkButton ID="lnkViewDraft" runat="server" Text="lnkViewDraft" />
  <asp:LinkButton ID="lnkDelDraft" runat="server" Text="lnkDelDraft" />
  <asp:LinkButton ID="lnkFinalizeDraft" runat="server" Text="lnkFinalizeDraft" />
  <a id="btnactionFinalize" runat="server" href="#">btnactionFinalize</a>
  <asp:LinkButton ID="lnkFinDraftAndPrint" runat="server" Text="lnkFinDraftAndPrint" />
  <asp:LinkButton ID="lnkFinRetDraft" runat="server" Text="lnkFinRetDraft" />
  <asp:LinkButton ID="lnkFinRetDraftAndPrint" runat="server" Text="lnkFinRetDraftAndPrint" />
  <asp:Label ID="dollarPast" runat="server" />
  <asp:Label ID="dollarCurrent" runat="server" />
  <asp:GridView ID="ProjectPhaseGrd" runat="server" AutoGenerateColumns="true">
    <Columns>
      <asp:TemplateField><ItemTemplate><asp:Label ID="percentagelbl" runat="server" /><asp:Label ID="actualpercentlbl" runat="server" /><asp:Label ID="lblPastPercent" runat="server" /><asp:TextBox ID="txtcurrpct" runat="server" /><asp:TextBox ID="txtcurramt" runat="server" /><asp:Label ID="ProjectPhaseGrd1" runat="server" /></ItemTemplate></asp:TemplateField>
    </Columns>
  </asp:GridView>
  <asp:TextBox ID="txtTotBudPerc" runat="server" />
  <asp:TextBox ID="txtTotBudStip" runat="server" />
  <asp:TextBox ID="txtTotActPerc" runat="server" />
  <asp:TextBox ID="txtTotActFee" runat="server" />
  <asp:TextBox ID="txtTotPastPerc" runat="server" />
  <asp:TextBox ID="txtTotPastAmt" runat="server" />
  <asp:TextBox ID="txtTotCurrPerc" runat="server" />
  <asp:TextBox ID="txtTotCurrAmt" runat="server" />
  <asp:TextBox ID="txtTotRem" runat="server" />
  <asp:Panel ID="divadjustment" runat="server" />
  <asp:Panel ID="divinvoice" runat="server" />
  <asp:Panel ID="divintrest" runat="server" />
  <asp:Panel ID="divtax" runat="server" />
  <asp:Panel ID="divinvoiceformat" runat="server" />
  <asp:Panel ID="divinvoiceoutput" runat="server" />
  <asp:Label ID="Label10" runat="server" />
  <asp:DropDownList ID="hourlySlpAdjLst" runat="server"><asp:ListItem Value="0">No Adjustment</asp:ListItem><asp:ListItem Value="1">Adjust Each Slip</asp:ListItem><asp:ListItem Value="2">Adjust Invoice</asp:ListItem></asp:DropDownList>
  <asp:Label ID="lblhAdj" runat="server" />
  <asp:DropDownList ID="hourlyAdjbyLst" runat="server"><asp:ListItem Value="0">%</asp:ListItem><asp:ListItem Value="1">$</asp:ListItem></asp:DropDownList>
  <asp:TextBox ID="hourlyAdjTxb" runat="server" />
  <asp:Label ID="lblHlyAppTo" runat="server" />
  <asp:DropDownList ID="hourlyApplytoLst" runat="server"><asp:ListItem Value="0">Time</asp:ListItem><asp:ListItem Value="1">Expenses</asp:ListItem><asp:ListItem Value="2">Total</asp:ListItem></asp:DropDownList>
  <asp:Label ID="lblHlyDesc" runat="server" />
  <asp:TextBox ID="hourlyAdjDescTxb" runat="server" />
  <asp:Label ID="Label13" runat="server" />
  <asp:DropDownList ID="modAdjLst" runat="server"><asp:ListItem Value="0">No Adjustment</asp:ListItem><asp:ListItem Value="1">Adjust Each Slip</asp:ListItem><asp:ListItem Value="2">Adjust Invoice</asp:ListItem></asp:DropDownList>
  <asp:Label ID="Label5" runat="server" />
  <asp:DropDownList ID="modAdjbyLst" runat="server"><asp:ListItem Value="0">%</asp:ListItem><asp:ListItem Value="1">$</asp:ListItem></asp:DropDownList>
  <asp:TextBox ID="modAdjVal" runat="server" />
  <asp:Label ID="lblModAppTo" runat="server" />
  <asp:DropDownList ID="modApplytoLst" runat="server"><asp:ListItem Value="0">Time</asp:ListItem><asp:ListItem Value="1">Expenses</asp:ListItem><asp:ListItem Value="2">Total</asp:ListItem></asp:DropDownList>
  <asp:Label ID="lblModDesc" runat="server" />
  <asp:TextBox ID="modAdjDescTxb" runat="server" />
  <asp:Label ID="Label15" runat="server" />
  <asp:DropDownList ID="pocAdjLst" runat="server"><asp:ListItem Value="0">No Adjustment</asp:ListItem><asp:ListItem Value="1">Adjust Each Slip</asp:ListItem><asp:ListItem Value="2">Adjust Invoice</asp:ListItem></asp:DropDownList>
  <asp:Label ID="Label16" runat="server" />
  <asp:DropDownList ID="pocAdjbyLst" runat="server"><asp:ListItem Value="0">%</asp:ListItem><asp:ListItem Value="1">$</asp:ListItem></asp:DropDownList>
  <asp:TextBox ID="pocAdjTxb" runat="server" />
  <asp:Label ID="lblPocAppTo" runat="server" />
  <asp:DropDownList ID="pocApplyLst" runat="server"><asp:ListItem Value="0">Time</asp:ListItem><asp:ListItem Value="1">Expenses</asp:ListItem><asp:ListItem Value="2">Total</asp:ListItem></asp:DropDownList>
  <asp:Label ID="lblPocDesc" runat="server" />
  <asp:TextBox ID="pocDescTxb" runat="server" />
  <asp:Label ID="Label17" runat="server" />
  <asp:DropDownList ID="ssAdjLst" runat="server"><asp:ListItem Value="0">No Adjustment</asp:ListItem><asp:ListItem Value="1">Adjust Each Slip</asp:ListItem><asp:ListItem Value="2">Adjust Invoice</asp:ListItem></asp:DropDownList>
  <asp:Label ID="Label19" runat="server" />
  <asp:DropDownList ID="ssAdjbyLst" runat="server"><asp:ListItem Value="0">%</asp:ListItem><asp:ListItem Value="1">$</asp:ListItem></asp:DropDownList>
  <asp:TextBox ID="ssAdjTxb" runat="server" />
  <asp:Label ID="lblSSAppTo" runat="server" />
  <asp:DropDownList ID="ssApplytoLst" runat="server"><asp:ListItem Value="0">Time</asp:ListItem><asp:ListItem Value="1">Expenses</asp:ListItem><asp:ListItem Value="2">Total</asp:ListItem></asp:DropDownList>
  <asp:Label ID="lblSSDesc" runat="server" />
  <asp:TextBox ID="ssAdjDescTxb" runat="server" />
  <asp:Label ID="Label4" runat="server" />
  <asp:DropDownList ID="ucAdjLst" runat="server"><asp:ListItem Value="0">No Adjustment</asp:ListItem><asp:ListItem Value="1">Adjust Each Slip</asp:ListItem><asp:ListItem Value="2">Adjust Invoice</asp:ListItem></asp:DropDownList>
  <asp:Label ID="Label21" runat="server" />
  <asp:DropDownList ID="unitcostAdjbyLst" runat="server"><asp:ListItem Value="0">%</asp:ListItem><asp:ListItem Value="1">$</asp:ListItem></asp:DropDownList>
  <asp:TextBox ID="unitcostAdjTxt" runat="server" />
  <asp:Label ID="lblUCtAppTo" runat="server" />
  <asp:DropDownList ID="unitcostApplyLst" runat="server"><asp:ListItem Value="0">Time</asp:ListItem><asp:ListItem Value="1">Expenses</asp:ListItem><asp:ListItem Value="2">Total</asp:ListItem></asp:DropDownList>
  <asp:Label ID="lblUCDes" runat="server" />
  <asp:TextBox ID="unitcostDescTxt" runat="server" />
  <asp:Label ID="lblexp" runat="server" />
  <asp:DropDownList ID="pmarkupLst" runat="server"><asp:ListItem Value="0">%</asp:ListItem><asp:ListItem Value="1">$</asp:ListItem></asp:DropDownList>
  <asp:TextBox ID="expmarkupTxb" runat="server" />
  <asp:Label ID="Label23" runat="server" />
  <asp:DropDownList ID="cmbShow" runat="server" />
  <asp:CheckBox ID="includeStatementChk" runat="server" />
  <asp:CheckBox ID="showretainerChk" runat="server" />
  <asp:CheckBox ID="showfeeCalculationChk" runat="server" />
  <asp:CheckBox ID="showDetailedDraftChk" runat="server" />
  <asp:Label ID="Label24" runat="server" />
  <asp:DropDownList ID="ddlpaymentterm" runat="server" />
  <asp:Label ID="Label25" runat="server" />
  <asp:DropDownList ID="ddlInterestTerm" runat="server" />
  <asp:Label ID="Label26" runat="server" />
  <asp:TextBox ID="txtannualrate" runat="server" />
  <asp:CheckBox ID="chkompoundintrest" runat="server" />
  <asp:Label ID="Label29" runat="server" />
  <asp:DropDownList ID="ddlTaxType" runat="server"><asp:ListItem Value="no_tax">No Tax</asp:ListItem><asp:ListItem Value="flat_rate">Flat Rate</asp:ListItem><asp:ListItem Value="two_rates">Two Rates</asp:ListItem><asp:ListItem Value="slip_specific">Slip Specific</asp:ListItem></asp:DropDownList>
  <asp:Label ID="lblCstmTaxPST" runat="server" />
  <asp:TextBox ID="txtapplyPST" runat="server" />
  <asp:Label ID="lblCstmTaxGST" runat="server" />
  <asp:TextBox ID="txtapplyGST" runat="server" />
  <asp:Label ID="lblTimeTax" runat="server" />
  <asp:TextBox ID="txtTimeTxt" runat="server" />
  <asp:Label ID="lblExpTax" runat="server" />
  <asp:TextBox ID="txtExpTxt" runat="server" />
  <asp:Button ID="btntaxdone" runat="server" Text="btntaxdone" />
  <div id="div_TEGrid" runat="server"></div>
  <asp:GridView ID="gridDetails" runat="server" AutoGenerateColumns="true">
    <Columns>
      <asp:TemplateField><ItemTemplate><asp:HiddenField ID="jcid" runat="server" /><asp:TextBox ID="txtRate" runat="server" /><asp:CheckBox ID="chkPST" runat="server" /><asp:CheckBox ID="chkGST" runat="server" /></ItemTemplate></asp:TemplateField>
    </Columns>
  </asp:GridView>
  <asp:Label ID="lbl" runat="server" />
  <asp:DropDownList ID="invoicesummarizebyLst" runat="server" />
  <asp:Label ID="Label27" runat="server" />
  <asp:CheckBox ID="invoicetimeslipChk" runat="server" />
  <asp:DropDownList ID="invoicetimeslipLst" runat="server" />
  <asp:CheckBox ID="showhoursChk" runat="server" />
  <asp:CheckBox ID="showrateChk" runat="server" />
  <asp:Label ID="Label28" runat="server" />
  <asp:CheckBox ID="invoiceexpenceChk" runat="server" />
  <asp:DropDownList ID="invoiceexpenceLst" runat="server" />
  <asp:CheckBox ID="showquntyrateChk" runat="server" />
  <asp:RadioButton ID="showprojectbalanceRdo" runat="server" />
  <asp:RadioButton ID="showinvoicetotalRdo" runat="server" />
  <asp:CheckBox ID="showTaskForTime" runat="server" />
  <asp:Label ID="Label30" runat="server" />
  <asp:TextBox ID="invoicetitleTxt" runat="server" />
  <asp:Label ID="Label37" runat="server" />
  <asp:CheckBox ID="displayattopChk" runat="server" />
  <asp:TextBox ID="invoicemessageTxt" runat="server" />
  <asp:Label ID="formatin" runat="server" />
  <asp:DropDownList ID="invoicetemplateLst" runat="server" />
  <asp:Label ID="lbo" runat="server" />
  <asp:RadioButton ID="VwrRdo" runat="server" />
  <asp:RadioButton ID="PdfRdo" runat="server" />
  <asp:RadioButton ID="rtfRdo" runat="server" />
  <asp:Label ID="Label39" runat="server" />
  <asp:Label ID="Label40" runat="server" />
  <asp:Label ID="Label38" runat="server" />
  <asp:TextBox ID="cutofstartdateTxt" runat="server" />
  <asp:TextBox ID="cutofenddateTxt" runat="server" />
  <asp:Label ID="Label41" runat="server" />
  <asp:TextBox ID="invoicedateTxt" runat="server" />
  <asp:Label ID="Label3" runat="server" />
  <asp:TextBox ID="txtInvNum" runat="server" />
  <asp:Button ID="invoicecancelBtn" runat="server" Text="invoicecancelBtn" />
  <asp:Button ID="btnContinue" runat="server" Text="btnContinue" />
  <asp:HiddenField ID="hdnBudFeeType" runat="server" />
  <asp:HiddenField ID="hdnInvMethod" runat="server" />
  <asp:Panel ID="pnlMsgbox" runat="server" />
  <asp:Label ID="lblBugMsg" runat="server" />
  <asp:Button ID="pnlBtnChange" runat="server" Text="pnlBtnChange" />
  <asp:Button ID="pnlBtnBudget" runat="server" Text="pnlBtnBudget" />
  <asp:Button ID="pnlBtnCancel" runat="server" Text="pnlBtnCancel" />
  <div id="divRetainer" runat="server"></div>
  <asp:TextBox ID="txtRetAvail" runat="server" />
  <asp:TextBox ID="txtInvAmt" runat="server" />
  <asp:TextBox ID="txtRetApply" runat="server" />
  <asp:TextBox ID="txtInvBal" runat="server" />
  <asp:HiddenField ID="hdnInvTimeLst" runat="server" />
  <asp:HiddenField ID="hdnInvExpLst" runat="server" />
  <asp:HiddenField ID="hdnoptNew" runat="server" />
  <asp:HiddenField ID="hdnTaxArr" runat="server" />
  <asp:HiddenField ID="hdnSelTab" runat="server" />
  <asp:HiddenField ID="hdnProjType" runat="server" />
  <asp:HiddenField ID="hdnDraftInvNo" runat="server" />
  <asp:HiddenField ID="hdnMode" runat="server" />
  <asp:HiddenField ID="hdnPermitted" runat="server" />
  <asp:HiddenField ID="hdnDraftExists" runat="server" />
  <asp:HiddenField ID="hdnHelper" runat="server" />
  <asp:HiddenField ID="hdnUCAmt" runat="server" />
  <asp:HiddenField ID="hdnInvNo" runat="server" />
  <asp:HiddenField ID="hdnCustInvNo" runat="server" />
  <asp:HiddenField ID="hdncutofstartdate" runat="server" />
  <asp:HiddenField ID="hdncutofenddate" runat="server" />
  <asp:HiddenField ID="hdninvoicedate" runat="server" />
  <asp:HiddenField ID="hdnDetectChanges" runat="server" />
  <asp:HiddenField ID="hdnPrintFinalizeInvoice" runat="server" />
</form>
<script type="text/javascript">
  // The invoice's number, offered in the box: a number typed over it is the invoice's own (custom) number.
  if (document.getElementById('btnContinue')) document.getElementById('btnContinue').addEventListener('click', function () {
    var box = document.getElementById('txtInvNum'), custom = box.value != box.defaultValue;
    document.getElementById('hdnInvNo').value = custom ? box.defaultValue : '';
    document.getElementById('hdnCustInvNo').value = custom ? box.value : '';
  });
</script>
</body>
</html>
