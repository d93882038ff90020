<%@ Page Language="C#" AutoEventWireup="false" Inherits="LorleNia.ReportsCustomInvoices" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>ReportsCustomInvoices</title></head>
<body>
<form id="form1" runat="server">
  <asp:Panel ID="pnlTB" runat="server" />
  <asp:ImageButton ID="cmdSave" runat="server" />
  <asp:LinkButton ID="lnkSave" runat="server" />
  <asp:Label ID="lblCustomReports" runat="server" />
  <asp:Panel ID="pnlMain" runat="server" />
  <asp:ImageButton ID="btnNew" runat="server" />
  <div id="pnlReportPanel" runat="server"></div>
  <asp:DataGrid ID="gridInvoices" runat="server" />
  <asp:Panel ID="pnlControls" runat="server" />
  <asp:Label ID="lblTitle" runat="server" />
  <asp:TextBox ID="txtTitle" runat="server" />
  <asp:Label ID="lblCustomReports3" runat="server" />
  <asp:TextBox ID="txtDescription" runat="server" />
  <asp:HiddenField ID="hiddenSearchTable" runat="server" />
  <asp:Label ID="lblCustomReports2" runat="server" />
  <asp:Panel ID="pnlAddFile" runat="server" />
  <asp:FileUpload ID="fuFile" runat="server" />
  <asp:Button ID="cmdAddFile" runat="server" />
  <asp:Button ID="cmdCancelFile" runat="server" />
  <asp:HiddenField ID="hdnBufferState" runat="server" />
</form>
</body>
</html>
