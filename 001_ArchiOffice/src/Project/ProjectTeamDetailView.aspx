<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.ProjectTeamDetailView" %>
<%@ Register TagPrefix="ao" Namespace="ArchiOffice" Assembly="ArchiOffice" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>ProjectTeamDetailView</title></head>
<body>
<form id="ProjectTeam" runat="server">
  <asp:ScriptManager ID="ScriptManager1" runat="server" />
  <ao:MonoDataGrid ID="gridTeam" runat="server" AutoGenerateColumns="true" />
  <asp:Label ID="Label5" runat="server" />
  <asp:CheckBox ID="chkUse" runat="server" />
  <asp:Label ID="Label1" runat="server" />
  <asp:TextBox ID="txtName" runat="server" />
  <asp:LinkButton ID="lnkReloadMaster" runat="server" Text="lnkReloadMaster" />
  <asp:Label ID="Label20" runat="server" />
  <asp:TextBox ID="txtBio" runat="server" />
  <asp:Image ID="ImgMember" runat="server" />
  <asp:FileUpload ID="fileUploadMember" runat="server" />
  <asp:LinkButton ID="lnkbtnClearImage" runat="server" Text="lnkbtnClearImage" />
  <asp:Button ID="donBtn" runat="server" Text="donBtn" />
  <asp:FileUpload ID="fileUploaddocument" runat="server" />
  <asp:Button ID="Button1" runat="server" Text="Button1" />
  <asp:HiddenField ID="hdn_MemberId" runat="server" />
  <asp:HiddenField ID="hdn_UserId" runat="server" />
  <asp:HiddenField ID="hdn_imgpath" runat="server" />
  <asp:Button ID="btnUploadDoc" runat="server" Text="btnUploadDoc" />
  <asp:HiddenField ID="hdnPhotoPath" runat="server" />
</form>
</body>
</html>
