<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.frmQBSync" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>frmQBSync</title><style>.hide { display: none; }</style></head>
<body>
<form id="form1" runat="server">
  <asp:Label ID="lblSmartMatch" runat="server" />
  <asp:Label ID="lblSyncSet" runat="server" />
  <asp:LinkButton ID="lnkEmpSend" runat="server" Text="lnkEmpSend" />
  <asp:LinkButton ID="lnkVendSet" runat="server" Text="lnkVendSet" />
  <asp:LinkButton ID="lnkClientsSend" runat="server" Text="lnkClientsSend" />
  <asp:LinkButton ID="lnkProjectsSend" runat="server" Text="lnkProjectsSend" />
  <asp:LinkButton ID="lnkJobCodesSend" runat="server" Text="lnkJobCodesSend" />
  <asp:LinkButton ID="lnkAccountCodesSend" runat="server" Text="lnkAccountCodesSend" />
  <asp:LinkButton ID="lnkTimeEntriesSend" runat="server" Text="lnkTimeEntriesSend" />
  <asp:LinkButton ID="lnkInvoicesSend" runat="server" Text="lnkInvoicesSend" />
  <asp:LinkButton ID="lnkPaymentSend" runat="server" Text="lnkPaymentSend" />
  <asp:LinkButton ID="lnkSendAll" runat="server" Text="lnkSendAll" />
  <asp:LinkButton ID="lnkEmpGet" runat="server" Text="lnkEmpGet" />
  <asp:LinkButton ID="lnkVendGet" runat="server" Text="lnkVendGet" />
  <asp:LinkButton ID="lnkClientsGet" runat="server" Text="lnkClientsGet" />
  <asp:LinkButton ID="lnkProjectsGet" runat="server" Text="lnkProjectsGet" />
  <asp:LinkButton ID="lnkJobCodesGet" runat="server" Text="lnkJobCodesGet" />
  <asp:LinkButton ID="lnkAccountCodesGet" runat="server" Text="lnkAccountCodesGet" />
  <asp:LinkButton ID="lnkTimeEntriesGet" runat="server" Text="lnkTimeEntriesGet" />
  <asp:LinkButton ID="lnkExpenseEntriesGet" runat="server" Text="lnkExpenseEntriesGet" />
  <asp:LinkButton ID="lnkInvoicesGet" runat="server" Text="lnkInvoicesGet" />
  <asp:LinkButton ID="lnkPaymentGet" runat="server" Text="lnkPaymentGet" />
  <asp:LinkButton ID="lnkGetAll" runat="server" Text="lnkGetAll" />
  <a id="lnkGethelp" runat="server" href="#">lnkGethelp</a>
  <asp:HiddenField ID="hdnConnection" runat="server" />
  <asp:HiddenField ID="hdnLoggedUser" runat="server" />
</form>
</body>
</html>
