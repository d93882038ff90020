<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.Company" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Company</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script><style>.hide { display: none; }</style></head>
<body>
<form id="form1" runat="server">
  <div id="divMessage"></div>
  <asp:ScriptManager ID="ScriptManagerStartup" runat="server" />
  <asp:Panel ID="pnlTB" runat="server" />
  <asp:ImageButton ID="cmdSave" runat="server" AlternateText="cmdSave" />
  <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
  <asp:Label ID="l1" runat="server" />
  <asp:Panel ID="Panel1" runat="server" />
  <asp:TextBox ID="txtAddress1" runat="server" />
  <asp:TextBox ID="txtAddress2" runat="server" />
  <asp:TextBox ID="txtCity" runat="server" />
  <asp:TextBox ID="txtZip" runat="server" />
  <asp:TextBox ID="txtState" runat="server" />
  <asp:TextBox ID="txtCompanyName" runat="server" />
  <asp:TextBox ID="txtCountry" runat="server" />
  <asp:CheckBox ID="chkUseSecuredLg" runat="server" />
  <asp:Label ID="Label1" runat="server" />
  <asp:Label ID="Label2" runat="server" />
  <asp:Label ID="Label3" runat="server" />
  <asp:Label ID="Label4" runat="server" />
  <asp:Label ID="Label5" runat="server" />
  <asp:Label ID="Label6" runat="server" />
  <asp:Label ID="Label13" runat="server" />
  <asp:Label ID="Label14" runat="server" />
  <asp:Panel ID="Panel2" runat="server" />
  <asp:Label ID="Label8" runat="server" />
  <asp:TextBox ID="txtPhone" runat="server" />
  <asp:Label ID="Label9" runat="server" />
  <asp:TextBox ID="txtEmail" runat="server" />
  <asp:TextBox ID="txtFax" runat="server" />
  <asp:HiddenField ID="phone_format" runat="server" />
  <asp:HiddenField ID="phone_format_flag" runat="server" />
  <asp:Label ID="Label12" runat="server" />
  <asp:Panel ID="Panel3" runat="server" />
  <asp:Label ID="Label10" runat="server" />
  <asp:TextBox ID="txtClientLicenseCode" runat="server" />
  <asp:Label ID="Label11" runat="server" />
  <asp:TextBox ID="txtLicenseCount" runat="server" />
  <asp:Button ID="btnValidate" runat="server" Text="btnValidate" />
  <asp:Panel ID="Panel4" runat="server" />
  <asp:ImageButton ID="btnAddLogo" runat="server" AlternateText="btnAddLogo" />
  <asp:ImageButton ID="btnRemoveLogo" runat="server" AlternateText="btnRemoveLogo" />
  <asp:Image ID="imgLogo" runat="server" />
  <asp:Panel ID="pnlAddLogo" runat="server" />
  <asp:Label ID="Label7" runat="server" />
  <asp:Button ID="cmdCancel" runat="server" Text="cmdCancel" />
  <asp:Button ID="cmdAddLogo" runat="server" Text="cmdAddLogo" />
  <input type="file" id="myFile" runat="server" />
  <asp:HiddenField ID="hdnBufferState" runat="server" />
</form>
</body>
</html>
