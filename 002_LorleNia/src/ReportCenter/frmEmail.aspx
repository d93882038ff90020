<%@ Page Language="C#" AutoEventWireup="false" Inherits="LorleNia.frmEmail" %>
<!DOCTYPE html>
<html>
<head runat="server" id="Head1"><title>frmEmail</title></head>
<body>
<form id="form1" runat="server">
  <asp:LinkButton ID="lnkSend" runat="server" />
  <asp:LinkButton ID="lnkAttach" runat="server" />
  <asp:LinkButton ID="lnkCancel" runat="server" />
  <asp:LinkButton ID="lnkHelp" runat="server" />
  <asp:Panel ID="Panel1" runat="server" />
  <asp:Label ID="lblTo" runat="server" />
  <asp:TextBox ID="txtTo" runat="server" />
  <asp:Label ID="lblCC" runat="server" />
  <asp:TextBox ID="txtCC" runat="server" />
  <asp:Label ID="lblBCC" runat="server" />
  <asp:TextBox ID="txtBCC" runat="server" />
  <asp:Label ID="lblSubject" runat="server" />
  <asp:TextBox ID="txtSubject" runat="server" />
  <asp:Label ID="lblAttachment" runat="server" />
  <asp:TextBox ID="txtAttachment" runat="server" />
  <asp:Panel ID="pnlUserAttachments" runat="server" />
  <asp:HiddenField ID="AttachmentTempName" runat="server" />
  <asp:HiddenField ID="DynamicCheckBoxState" runat="server" />
  <asp:TextBox ID="txtMessage" runat="server" />
  <asp:HiddenField ID="hdnChangeInMailMsg" runat="server" />
  <asp:FileUpload ID="fuFile" runat="server" />
  <asp:Button ID="cmdAddFile" runat="server" />
  <asp:Button ID="cmdCancelFile" runat="server" />
  <div id="divProgress" runat="server"></div>
</form>
</body>
</html>
