<%@ Page Language="C#" AutoEventWireup="false" Inherits="ElriTec.ProjectSummary" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>ProjectSummary</title><style>.hide { display: none; }</style></head>
<body>
<form id="form1" runat="server">
  <asp:TextBox ID="billingclientTxt" runat="server" />
  <asp:Label ID="lblperhourtext" runat="server" />
  <a id="lnkCreateInv" runat="server" href="#">lnkCreateInv</a>
  <a id="lnkDeleteDraft" runat="server" href="#">lnkDeleteDraft</a>
  <a id="lnkFinDraft" runat="server" href="#">lnkFinDraft</a>
  <asp:LinkButton ID="rptProjectSummary" runat="server" Text="rptProjectSummary" />
  <asp:Label ID="dollardhrdbudget" runat="server" />
  <asp:Label ID="dollarhours" runat="server" />
  <asp:GridView ID="grdprojectPhase" runat="server" AutoGenerateColumns="true">
    <Columns>
      <asp:TemplateField><ItemTemplate><asp:Label ID="lblBudPer" runat="server" /><asp:Label ID="lblPrjActPct" runat="server" /><asp:Label ID="lblInvPct" runat="server" /><asp:Label ID="grdprojectPhase1" runat="server" /></ItemTemplate></asp:TemplateField>
    </Columns>
  </asp:GridView>
  <asp:Label ID="Label1" runat="server" />
  <asp:Label ID="Label2" runat="server" />
  <asp:Label ID="Label3" runat="server" />
  <asp:Label ID="lblbHrFees" runat="server" />
  <asp:Label ID="Label4" runat="server" />
  <asp:Label ID="lblaPercent" runat="server" />
  <asp:Label ID="lblActHrs" runat="server" />
  <asp:Label ID="lblactRate" runat="server" />
  <asp:Label ID="lblAFeeExp" runat="server" />
  <asp:Label ID="lblIPercent" runat="server" />
  <asp:Label ID="lblIhrsFee" runat="server" />
  <asp:Label ID="lblIfeeExp" runat="server" />
  <asp:Label ID="lblremain" runat="server" />
  <asp:Label ID="jobCodeHourlyRadiotext" runat="server" />
  <asp:Label ID="dollarhoursbudgetAdd" runat="server" />
  <asp:Label ID="dollarActhours" runat="server" />
  <asp:GridView ID="grdprojectjobcode" runat="server" AutoGenerateColumns="true">
    <Columns>
      <asp:TemplateField><ItemTemplate><asp:Label ID="grdprojectjobcode1" runat="server" /><asp:Label ID="lblJCActPercent" runat="server" /><asp:Label ID="lblInvPercent" runat="server" /></ItemTemplate></asp:TemplateField>
    </Columns>
  </asp:GridView>
  <asp:Label ID="lbljbhours" runat="server" />
  <asp:Label ID="lbljbudgetrate" runat="server" />
  <asp:Label ID="lbljb_feeexp" runat="server" />
  <asp:Label ID="Label5" runat="server" />
  <asp:Label ID="lbljahours" runat="server" />
  <asp:Label ID="lbljbAvgActaulRate" runat="server" />
  <asp:Label ID="lbljaFeeEXp" runat="server" />
  <asp:Label ID="Label6" runat="server" />
  <asp:Label ID="lbljiFee" runat="server" />
  <asp:Label ID="lbljiremain" runat="server" />
  <asp:Label ID="lblGrandBPercent" runat="server" />
  <asp:Label ID="lblGrandBHrs" runat="server" />
  <asp:Label ID="lblGrandBHourRate" runat="server" />
  <asp:Label ID="lblGrandBFeeExpFee" runat="server" />
  <asp:Label ID="lblGrandBHrFee" runat="server" />
  <asp:Label ID="Label7" runat="server" />
  <asp:Label ID="lblGrandAHrs" runat="server" />
  <asp:Label ID="lblGrandAHourRate" runat="server" />
  <asp:Label ID="lblGrandAFeeExp" runat="server" />
  <asp:Label ID="lblGrandInvPercent" runat="server" />
  <asp:Label ID="lblGrandInvFeeExp" runat="server" />
  <asp:Label ID="lblGrandInvHRFee" runat="server" />
  <asp:Label ID="lblGrandRem" runat="server" />
  <asp:TextBox ID="txtStartDate" runat="server" />
  <asp:TextBox ID="txtEndDate" runat="server" />
  <asp:Label ID="Label39" runat="server" />
  <asp:Label ID="Label40" runat="server" />
  <asp:Label ID="Label38" runat="server" />
  <asp:TextBox ID="cutofstartdateTxt" runat="server" />
  <asp:TextBox ID="cutofenddateTxt" runat="server" />
  <asp:Label ID="Label41" runat="server" />
  <asp:TextBox ID="invoicedateTxt" runat="server" />
  <asp:Label ID="Label8" runat="server" />
  <asp:TextBox ID="txtInvNum" runat="server" />
  <asp:Button ID="invoicecancelBtn" runat="server" Text="invoicecancelBtn" />
  <asp:Button ID="btnContinue" runat="server" Text="btnContinue" />
  <asp:Panel ID="sysInfocontainer" runat="server" />
  <asp:HiddenField ID="sysDecimalSeperator" runat="server" />
  <asp:HiddenField ID="sysGroupSeperator" runat="server" />
  <asp:HiddenField ID="sysTestValue" runat="server" />
  <asp:HiddenField ID="sysSymbol" runat="server" />
  <asp:HiddenField ID="hdnviewslipvalue" runat="server" />
  <asp:Panel ID="crInfocontainer" runat="server" />
  <asp:HiddenField ID="CrDecimalSeperator" runat="server" />
  <asp:HiddenField ID="CrGroupSeperator" runat="server" />
  <asp:HiddenField ID="crTestValue" runat="server" />
  <asp:HiddenField ID="CrSymbol" runat="server" />
  <asp:HiddenField ID="AODateFormat" runat="server" />
  <asp:HiddenField ID="hdnClientId" runat="server" />
  <asp:HiddenField ID="hdnCanCreateInv" runat="server" />
  <asp:HiddenField ID="hdninvoicedate" runat="server" />
  <asp:HiddenField ID="hdnHelper" runat="server" />
  <asp:HiddenField ID="hdnPermitted" runat="server" Value="False" />
  <asp:HiddenField ID="hdnChkPreview" runat="server" />
  <asp:HiddenField ID="hdnInvNo" runat="server" />
  <asp:HiddenField ID="hdnCustInvNo" runat="server" />
  <asp:HiddenField ID="hdncutofstartdate" runat="server" />
  <asp:HiddenField ID="hdncutofenddate" runat="server" />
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
