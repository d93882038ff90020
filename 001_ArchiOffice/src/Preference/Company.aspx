<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.Company" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Company</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script><style>.hide { display: none; }</style>
<script type="text/javascript">
  // A phone or fax number in the preferences' phone format (phone_format, '#' a digit) unless the format is turned off.
  function fp_phoneformat(box, hidden) {
    var format = document.getElementById('phone_format').value, off = document.getElementById('phone_format_flag').value.toLowerCase();
    var digits = box.value.replace(/\D/g, '');
    if (!format || off == '1' || off == 'true' || digits.length != format.split('#').length - 1) return;
    var i = 0;
    box.value = format.replace(/#/g, function () { return digits.charAt(i++); });
  }
</script></head>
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
