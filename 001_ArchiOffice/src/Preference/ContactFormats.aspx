<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.ContactFormats" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>ContactFormats</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script><style>.hide { display: none; }</style><script type="text/javascript">
  // A name part button adds its token to the format; the sample shows the format on the user's own name (st[] the page writes).
  var fpTokens = { btnFirstInitial: ['{first-initial}', 1], btnFirstName: ['{firstname}', 2], btnMiddleInitial: ['{middle-initial}', 3], btnLastName: ['{lastname}', 4], btnLastInitial: ['{last-initial}', 5] };
  function fpAddToken(id) {
    document.getElementById('txtContactNameFormat').value += fpTokens[id][0];
    var s = document.getElementById('txtContactNameFormat').value;
    for (var k in fpTokens) s = s.split(fpTokens[k][0]).join(st[fpTokens[k][1]] || '');
    document.getElementById('txtSample').value = s;
    return false;
  }
</script></head>
<body>
<form id="form1" runat="server">
  <div id="divMessage"></div>
  <asp:ScriptManager ID="ScriptManagerStartup" runat="server" />
  <asp:Panel ID="pnlTB" runat="server" />
  <asp:ImageButton ID="cmdSave" runat="server" AlternateText="cmdSave" />
  <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
  <asp:Label ID="Label12" runat="server" />
  <asp:Panel ID="Panel1" runat="server" />
  <asp:Label ID="Label13" runat="server" />
  <asp:TextBox ID="txtContactNameFormat" runat="server" />
  <asp:ImageButton ID="btnDeleteContactFormat" runat="server" AlternateText="btnDeleteContactFormat" />
  <asp:Label ID="Label14" runat="server" />
  <asp:TextBox ID="txtSample" runat="server" />
  <asp:Button ID="btnUpdate" runat="server" Text="btnUpdate" />
  <asp:Label ID="Label15" runat="server" />
  <asp:Button ID="btnFirstInitial" runat="server" Text="btnFirstInitial" OnClientClick="return fpAddToken(this.id);" />
  <asp:Button ID="btnFirstName" runat="server" Text="btnFirstName" OnClientClick="return fpAddToken(this.id);" />
  <asp:Button ID="btnMiddleInitial" runat="server" Text="btnMiddleInitial" OnClientClick="return fpAddToken(this.id);" />
  <asp:Button ID="btnLastInitial" runat="server" Text="btnLastInitial" OnClientClick="return fpAddToken(this.id);" />
  <asp:Button ID="btnLastName" runat="server" Text="btnLastName" OnClientClick="return fpAddToken(this.id);" />
  <asp:Label ID="Label1" runat="server" />
  <asp:Label ID="Label2" runat="server" />
  <asp:Label ID="Label3" runat="server" />
  <asp:Label ID="Label4" runat="server" />
  <asp:Label ID="Label5" runat="server" />
  <asp:HiddenField ID="hdnBufferState" runat="server" />
</form>
</body>
</html>
