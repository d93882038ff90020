<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.UsersDefaults" %>
<%@ Register TagPrefix="ao" Namespace="ArchiOffice" Assembly="ArchiOffice" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>UsersDefaults</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script><style>.hide { display: none; }</style><script type="text/javascript">
  // The number of users ticked for update notices goes back with the form (the page shows "n Selected").
  function fpCountSelected() {
    var n = 0, boxes = document.querySelectorAll('#gridUsersForNotification input[type=checkbox]');
    for (var i = 0; i < boxes.length; i++) if (boxes[i].checked) n++;
    document.getElementById('CountHiddenField').value = n;
  }
</script></head>
<body>
<form id="form1" runat="server" onsubmit="fpCountSelected();">
  <div id="divMessage"></div>
  <asp:ScriptManager ID="ScriptManagerStartup" runat="server" />
  <asp:Panel ID="pnlTB" runat="server" />
  <asp:ImageButton ID="cmdSave" runat="server" AlternateText="cmdSave" />
  <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
  <asp:Label ID="Label12" runat="server" />
  <asp:Panel ID="Panel1" runat="server" />
  <asp:Panel ID="Panel2" runat="server" />
  <asp:Label ID="Label13" runat="server" />
  <asp:CheckBox ID="chkAutoAssignWorkgroup" runat="server" />
  <asp:CheckBox ID="chkUseSkype" runat="server" />
  <asp:Panel ID="Panel3" runat="server" />
  <asp:Label ID="Label14" runat="server" />
  <asp:Label ID="Label15" runat="server" />
  <asp:Label ID="Label1" runat="server" />
  <asp:Label ID="Label2" runat="server" />
  <asp:Label ID="Label3" runat="server" />
  <asp:TextBox ID="txtChargeRate" runat="server" />
  <asp:TextBox ID="txtCostRate" runat="server" />
  <asp:TextBox ID="txtDPESalary" runat="server" />
  <asp:TextBox ID="txtDSESalary" runat="server" />
  <asp:Panel ID="pnlUpdatePatchNotification" runat="server" />
  <asp:Label ID="lblPatchUpdate" runat="server" />
  <asp:TextBox ID="txtRemindersFor" runat="server" />
  <asp:ImageButton ID="Image1" runat="server" AlternateText="Image1" />
  <asp:Panel ID="PanEmp" runat="server" />
  <ao:MonoDataGrid ID="gridUsersForNotification" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:TemplateColumn HeaderText=""><ItemTemplate><asp:CheckBox ID="chkSelect" runat="server" Checked='<%# Eval("cSEL").ToString() == "1" || Eval("cSEL").ToString() == "True" %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:BoundColumn DataField="user_logon" HeaderText="User" />
      <asp:BoundColumn DataField="user_id"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
    </Columns>
  </ao:MonoDataGrid>
  <asp:Label ID="Label4" runat="server" />
  <asp:TextBox ID="txtEventNotify" runat="server" />
  <asp:Label ID="Label5" runat="server" />
  <asp:CheckBox ID="chkEventNotify" runat="server" />
  <asp:HiddenField ID="hdnDecimalSeparator" runat="server" />
  <asp:HiddenField ID="CountHiddenField" runat="server" Value="0" />
  <asp:HiddenField ID="hdnBufferState" runat="server" />
</form>
</body>
</html>
