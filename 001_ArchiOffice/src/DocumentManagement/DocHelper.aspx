<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.DocHelper" %>
<%@ Register TagPrefix="ao" Namespace="ArchiOffice" Assembly="ArchiOffice" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>DocHelper</title></head>
<body>
<form id="form1" runat="server">
  <asp:LinkButton ID="iii" runat="server" Text="iii" />
  <asp:HiddenField ID="hdnFURL" runat="server" />
  <asp:HiddenField ID="hdnFileHelperMDT" runat="server" />
  <asp:HiddenField ID="hdnFileUncPath" runat="server" />
  <asp:HiddenField ID="hdnLoggedUserId" runat="server" />
  <asp:HiddenField ID="hdnArchiOfficeConnection" runat="server" />
</form>
</body>
</html>
