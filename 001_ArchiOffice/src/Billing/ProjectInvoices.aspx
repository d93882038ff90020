<%@ Page Language="C#" AutoEventWireup="false" Inherits="ElriTec.ProjectInvoiceBase" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>ProjectInvoiceBase</title><style>.hide { display: none; }</style></head>
<body>
<form id="form1" runat="server">
  <asp:TextBox ID="billingclientTxt" runat="server" />
  <asp:Label ID="lbl" runat="server" />
  <asp:TextBox ID="invoicefromdateTxt" runat="server" />
  <asp:ImageButton ID="cmdclearfromdate" runat="server" AlternateText="cmdclearfromdate" />
  <asp:Label ID="Label1" runat="server" />
  <asp:TextBox ID="invoicetodateTxt" runat="server" />
  <asp:ImageButton ID="cmdcleartodate" runat="server" AlternateText="cmdcleartodate" />
  <asp:Label ID="Label3" runat="server" />
  <asp:DropDownList ID="ddlNoOfRows" runat="server" />
  <a id="lnkCreateInv" runat="server" href="#">lnkCreateInv</a>
  <a id="lnkDeleteDraft" runat="server" href="#">lnkDeleteDraft</a>
  <a id="lnkFinDraft" runat="server" href="#">lnkFinDraft</a>
  <asp:LinkButton ID="lnkList" runat="server" Text="lnkList" />
  <a id="lnkEmail" runat="server" href="#">lnkEmail</a>
  <asp:GridView ID="projectinvoicesGrd" runat="server" AutoGenerateColumns="true">
    <Columns>
      <asp:TemplateField><ItemTemplate><asp:HiddenField ID="invoiceid" runat="server" /><asp:Label ID="invoicemethod" runat="server" /><asp:Label ID="islock" runat="server" /><input type="checkbox" id="chkSelect" runat="server" /></ItemTemplate></asp:TemplateField>
    </Columns>
  </asp:GridView>
  <asp:LinkButton ID="rptPrintStatement" runat="server" Text="rptPrintStatement" />
  <asp:LinkButton ID="rptPrintSummary" runat="server" Text="rptPrintSummary" />
  <asp:LinkButton ID="rptPrintClientStatement" runat="server" Text="rptPrintClientStatement" />
  <asp:TextBox ID="totalpaidTxt" runat="server" />
  <asp:TextBox ID="projectbalanceTxt" runat="server" />
  <asp:Button ID="btnPreviewInvoice" runat="server" Text="btnPreviewInvoice" />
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
  <asp:HiddenField ID="hdnInvoice" runat="server" />
  <asp:HiddenField ID="hdnInvoiceEdit" runat="server" />
  <asp:HiddenField ID="hdnClientId" runat="server" />
  <asp:HiddenField ID="hdnSelInvId" runat="server" />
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
</body>
</html>
