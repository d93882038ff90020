<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.FolderList" %>
<%@ Register TagPrefix="ao" Namespace="ArchiOffice" Assembly="ArchiOffice" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>FolderList</title>
<script>
  // Hands the picked folder back to the text box of the page that opened this window (defined before the form,
  // where the code registers the call to it).
  function updateWin(path, textBox, name) { if (window.opener) { var t = window.opener.document.getElementById(textBox); if (t) t.value = path; } }
</script>
</head>
<body>
<form id="form1" runat="server">
  <asp:LinkButton ID="LinkButton1" runat="server" Text="LinkButton1" />
  <asp:Label ID="Label1" runat="server" />
  <asp:Label ID="Label2" runat="server" />
  <asp:TextBox ID="txtDirectory" runat="server" />
  <asp:ImageButton ID="btnGo" runat="server" AlternateText="Go" />
  <asp:TreeView ID="tv" runat="server" ExpandDepth="1" />
</form>
</body>
</html>
