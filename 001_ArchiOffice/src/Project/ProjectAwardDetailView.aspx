<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.ProjectAwardDetailView" %>
<%@ Register TagPrefix="ao" Namespace="ArchiOffice" Assembly="ArchiOffice" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>ProjectAwardDetailView</title></head>
<body>
<form id="ProjectAward" runat="server">
  <asp:ScriptManager ID="ScriptManager1" runat="server" />
  <ao:MonoDataGrid ID="gridAward" runat="server" AutoGenerateColumns="true" />
  <asp:LinkButton ID="lnknew" runat="server" Text="lnknew" />
  <asp:LinkButton ID="lnkDelete" runat="server" Text="lnkDelete" />
  <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
  <asp:Label ID="Label5" runat="server" />
  <asp:CheckBox ID="chkUse" runat="server" />
  <asp:Label ID="Label6" runat="server" />
  <asp:TextBox ID="txt_Des" runat="server" />
  <asp:TextBox ID="txt_Award_Name" runat="server" />
  <asp:TextBox ID="txt_Year" runat="server" />
  <asp:Label ID="Label8" runat="server" />
  <asp:Label ID="Label9" runat="server" />
  <asp:Label ID="Label1" runat="server" />
  <asp:Image ID="ImgAward" runat="server" />
  <asp:LinkButton ID="lnkbtnClearImage" runat="server" Text="lnkbtnClearImage" />
  <asp:Button ID="btnDone" runat="server" Text="btnDone" />
  <asp:FileUpload ID="fileUploaddocument" runat="server" />
  <asp:Button ID="Button1" runat="server" Text="Button1" />
  <asp:HiddenField ID="hdn_ProjectAwardId" runat="server" />
  <asp:HiddenField ID="hdn_imgpath" runat="server" />
  <asp:HiddenField ID="hdnPhotoPath" runat="server" />
</form>
</body>
</html>
