<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.WebAccessURLs" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>WebAccessURLs</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script><style>.hide { display: none; }</style></head>
<body>
<form id="form1" runat="server">
  <div id="divMessage"></div>
  <asp:ScriptManager ID="ScriptManagerStartup" runat="server" />
  <asp:Panel ID="pnlTB" runat="server" />
  <asp:ImageButton ID="cmdSave" runat="server" AlternateText="cmdSave" />
  <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
  <asp:Label ID="Label1" runat="server" />
  <asp:Panel ID="Panel1" runat="server" />
  <asp:Label ID="Label2" runat="server" />
  <asp:DropDownList ID="ddDefaultWebSite" runat="server" AutoPostBack="true" />
  <asp:ImageButton ID="btnAdd" runat="server" AlternateText="btnAdd" />
  <asp:ImageButton ID="btnDelete" runat="server" AlternateText="btnDelete" />
  <asp:Label ID="Label3" runat="server" />
  <asp:TextBox ID="txtName" runat="server" />
  <asp:Label ID="Label4" runat="server" />
  <asp:TextBox ID="txtMapURL" runat="server" />
  <asp:Label ID="Label5" runat="server" />
  <asp:TextBox ID="txtDirectionsURL" runat="server" />
  <asp:Label ID="Label6" runat="server" />
  <asp:TextBox ID="txtFlashHelpURL" runat="server" />
  <asp:ImageButton ID="imgGo" runat="server" AlternateText="imgGo" />
  <asp:Panel ID="pnlAdd" runat="server" />
  <asp:Label ID="Label7" runat="server" />
  <asp:TextBox ID="txtAdd" runat="server" />
  <asp:Button ID="btnCancel" runat="server" Text="btnCancel" />
  <asp:Button ID="btnDone" runat="server" Text="Done" OnClientClick="__doPostBack('fp_addNewUrl', document.getElementById('txtAdd').value); return false;" />
  <asp:HiddenField ID="hdnBufferState" runat="server" />
</form>
</body>
</html>
