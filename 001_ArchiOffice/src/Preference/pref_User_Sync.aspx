<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.UsersSync" %>
<%@ Register TagPrefix="ao" Namespace="ArchiOffice" Assembly="ArchiOffice" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>User Sync</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script><style>.hide { display: none; }</style><script type="text/javascript">
  // The new user's entries as the code reads them: name^initials^login^password.
  function fpSetNewUser() {
    var v = function (id) { return document.getElementById(id).value; };
    document.getElementById('hdnUserDetails').value = [v('txtUserName'), v('txtInital'), v('txtLoginName'), v('txtPassword')].join('^');
  }
</script>
</head>
<body>
<form id="form1" runat="server">
  <div id="divMessage"></div>
  <asp:ScriptManager ID="ScriptManager1" runat="server" />
  <asp:Label ID="Label1" runat="server" />
  <asp:ImageButton ID="btnGoToContact" runat="server" AlternateText="btnGoToContact" />
  <asp:Image ID="btnNew" runat="server" />
  <ao:MonoDataGrid ID="gridUser" runat="server" AutoGenerateColumns="false" AllowSorting="true">
    <Columns>
      <asp:BoundColumn DataField="user_id"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
      <asp:BoundColumn DataField="security_group_id"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
      <asp:TemplateColumn><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /><ItemTemplate><asp:DropDownList ID="ddGroup" runat="server" /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="L"><ItemTemplate><asp:CheckBox ID="chkLicensed" runat="server" Checked='<%# Eval("is_licensed").ToString() == "1" || Eval("is_licensed").ToString() == "True" %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:BoundColumn DataField="clc_user_name" HeaderText="User" SortExpression="clc_user_name" />
      <asp:BoundColumn DataField="status" HeaderText="Status" SortExpression="status" />
      <asp:TemplateColumn><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:TemplateColumn>
      <asp:ButtonColumn CommandName="Select" Text="Select" />
      <asp:ButtonColumn CommandName="Delete" Text="Delete" />
      <asp:BoundColumn DataField="contact_id"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
      <asp:BoundColumn DataField="clc_user_name"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
    </Columns>
  </ao:MonoDataGrid>
  <div id="divSyncFilterUsers" runat="server"></div>
  <asp:CheckBox ID="chkFilter" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label10" runat="server" />
  <asp:TextBox ID="txtStart" runat="server" />
  <asp:TextBox ID="txtContains" runat="server" />
  <asp:DropDownList ID="ddFGroup" runat="server" />
  <asp:Label ID="Label11" runat="server" />
  <asp:CheckBox ID="chkActive" runat="server" />
  <asp:CheckBox ID="chkOnLeave" runat="server" />
  <asp:CheckBox ID="chkTerminated" runat="server" />
  <asp:DropDownList ID="ddOrAnd" runat="server"><asp:ListItem>AND</asp:ListItem><asp:ListItem>OR</asp:ListItem></asp:DropDownList>
  <asp:Label ID="Label12" runat="server" />
  <asp:Label ID="Label13" runat="server" />
  <asp:Label ID="Label14" runat="server" />
  <asp:Label ID="lblSync" runat="server" />
  <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
  <asp:Label ID="lblUserName" runat="server" />
  <asp:Label ID="lblType" runat="server" />
  <asp:Panel ID="pnlScratch" runat="server"></asp:Panel>
  <asp:Label ID="Label2" runat="server" />
  <asp:TextBox ID="txtScratchFolder" runat="server" />
  <asp:ImageButton ID="btnScratchPathMac" runat="server" AlternateText="btnScratchPathMac" />
  <asp:Label ID="lblMACEmailClient" runat="server" />
  <asp:Label ID="lblMACContactsClient" runat="server" />
  <asp:Label ID="lblMACEventClient" runat="server" />
  <asp:Label ID="lblPCClient" runat="server" />
  <asp:Label ID="lblOutLookFolder" runat="server" />
  <asp:Label ID="lblEmailSig" runat="server" />
  <asp:DropDownList ID="ddType" runat="server"><asp:ListItem Value=""></asp:ListItem><asp:ListItem>Text</asp:ListItem><asp:ListItem>HTML</asp:ListItem></asp:DropDownList>
  <asp:TextBox ID="txtLastSyncContacts" runat="server" />
  <asp:TextBox ID="txtLastSyncEmails" runat="server" />
  <asp:TextBox ID="txtLastSyncEvents" runat="server" />
  <asp:TextBox ID="txtOutlookFolder" runat="server" />
  <asp:CheckBox ID="chkArchive" runat="server" />
  <asp:CheckBox ID="chkUploadAtt" runat="server" />
  <asp:CheckBox ID="chkUseSync" runat="server" />
  <asp:CheckBox ID="chkSyncContacts" runat="server" />
  <asp:ImageButton ID="cmdContactSync" runat="server" AlternateText="cmdContactSync" />
  <asp:ImageButton ID="cmdOutlookButton" runat="server" AlternateText="cmdOutlookButton" />
  <asp:CheckBox ID="chkSyncEmails" runat="server" />
  <asp:CheckBox ID="chkSyncEvents" runat="server" />
  <asp:ImageButton ID="cmdEmailSync" runat="server" AlternateText="cmdEmailSync" />
  <asp:ImageButton ID="cmdEventSync" runat="server" AlternateText="cmdEventSync" />
  <asp:TextBox ID="txtEmailSignature" runat="server" />
  <asp:CheckBox ID="chkOutlook" runat="server" />
  <asp:Panel ID="Panel1" runat="server"></asp:Panel>
  <asp:CheckBox ID="chkEntourageEvent" runat="server" />
  <asp:CheckBox ID="chkiCalEvent" runat="server" />
  <asp:Panel ID="Panel2" runat="server"></asp:Panel>
  <asp:CheckBox ID="chkEntourageContacts" runat="server" />
  <asp:CheckBox ID="chkAddrBookContacts" runat="server" />
  <asp:Panel ID="Panel3" runat="server"></asp:Panel>
  <asp:CheckBox ID="chkEntourageEmail" runat="server" />
  <asp:CheckBox ID="chkAppleMailEmail" runat="server" />
  <asp:HiddenField ID="txtUserSyncOptionsID" runat="server" />
  <asp:HiddenField ID="hdncontactsync" runat="server" />
  <asp:HiddenField ID="hdnemailsync" runat="server" />
  <asp:HiddenField ID="hdneventsync" runat="server" />
  <asp:Panel ID="pnlAddUser" runat="server"></asp:Panel>
  <asp:Label ID="Label3" runat="server" />
  <asp:TextBox ID="txtUserName" runat="server" />
  <asp:Label ID="Label4" runat="server" />
  <asp:TextBox ID="txtInital" runat="server" />
  <asp:Label ID="Label6" runat="server" />
  <asp:TextBox ID="txtLoginName" runat="server" />
  <asp:Label ID="Label5" runat="server" />
  <asp:TextBox ID="txtPassword" runat="server" />
  <asp:Button ID="btnCancel" runat="server" Text="btnCancel" />
  <asp:Button ID="btnDone" runat="server" Text="btnDone" OnClientClick="fpSetNewUser();" />
  <asp:HiddenField ID="hdnSecChk" runat="server" />
  <asp:HiddenField ID="hdnUserDetails" runat="server" />
  <asp:HiddenField ID="hdnSelRowId" runat="server" />
  <asp:HiddenField ID="hdngridUserUpdated" runat="server" Value="False" />
  <asp:HiddenField ID="hdnBufferState" runat="server" />
  <script>
    // A row's name or status selects that user (hdnSelRowId: id^^row number).
    function fp_SelRow(i) { var g = document.getElementById('gridUser'); document.getElementById('hdnSelRowId').value = g.rows[i + 1].cells[0].innerText + '^^' + (i + 1); __doPostBack('SELECTROW', ''); }
  </script>
</form>
</body>
</html>
