<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.ContactList" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>ContactList</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script>
<style>.hide { display: none; }</style>
<script type="text/javascript">
  // The Active box of a row: adds the contact to the user's list or takes it off (ContactAjax).
  function ContactActiveInactive(chkId, contactId) {
    var x = new XMLHttpRequest();
    x.open("POST", "../ElriTec/ContactAjax.ashx?operation=SaveContactActiveInactive", true);
    x.setRequestHeader("Content-Type", "application/x-www-form-urlencoded");
    x.send("hiddenContactId=" + encodeURIComponent(contactId) + "&clc_flag_active=" + document.getElementById(chkId).checked + "&selectedtab=");
  }
  // A contact assigned to a note, drawing, RFI or document: its detail opens again in the detail window, at the size given.
  function _openAssignedWindows(url, width, height) {
    window.open(url, 'newwin', 'toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=' + height + ',width=' + width + ',left=80,top=10');
  }
  // A row's Edit image opens the contact (its onclick sets the location); the image does not post the list back.
  document.addEventListener("click", function (e) {
    if (e.target.id && e.target.id.indexOf("cmd_editContact") >= 0) e.preventDefault();
  }, true);
</script>
</head>
<body>
<form id="form1" runat="server">
  <%-- The code registers scripts through ScriptManager, which under Mono needs one on the page. --%>
  <asp:ScriptManager ID="ScriptManagerStartup" runat="server" />
  <asp:Panel ID="pnlBottom" runat="server" />
  <asp:TextBox ID="txtFinder" runat="server" />
  <asp:ImageButton ID="cmdFind" runat="server" AlternateText="cmdFind" />
  <asp:LinkButton ID="lnkPrint" runat="server" Text="lnkPrint" />
  <asp:LinkButton ID="lnknew" runat="server" Text="lnknew" />
  <asp:LinkButton ID="lnkcmd_mylist" runat="server" Text="lnkcmd_mylist" />
  <asp:LinkButton ID="lnkfind" runat="server" Text="Find" OnClientClick="location.href='../Search/ContactSearch.aspx?Page=Contact'; return false;" />
  <asp:LinkButton ID="lnkrefind" runat="server" Text="Found set" OnClientClick="location.href='ContactList.aspx?Page=Contact&requestFromSearch=true'; return false;" />
  <asp:LinkButton ID="lnkfindall" runat="server" Text="lnkfindall" />
  <asp:LinkButton ID="lnkPrintContactlist" runat="server" Text="lnkPrintContactlist" />
  <asp:DataGrid ID="gridContacts" runat="server" AutoGenerateColumns="false" AllowPaging="true" PageSize="25" AllowSorting="true" CssClass="grid">
    <Columns>
      <asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="cmd_editContact" runat="server" AlternateText="Edit" /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="cmd_deleteContact" runat="server" AlternateText="Delete" CommandName="Delete" /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Active"><ItemTemplate><asp:CheckBox ID="chkStatus" runat="server" Checked='<%# Convert.ToString(Eval("clc_flag_active")) == "1" %>' /><asp:HiddenField ID="hdnContactuserid" runat="server" Value='<%# Eval("created_by_id") %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:BoundColumn DataField="contact_id" ItemStyle-CssClass="hide" HeaderStyle-CssClass="hide" />
      <asp:TemplateColumn HeaderText="Name" SortExpression="contact_name"><ItemTemplate><asp:Label ID="lblName" runat="server" Text='<%# Eval("contact_name") %>' ToolTip='<%# Eval("contact_name") %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:BoundColumn DataField="company_name" HeaderText="Company" SortExpression="company_name" />
      <asp:BoundColumn DataField="job_title" HeaderText="Title" SortExpression="job_title" />
      <asp:BoundColumn DataField="contact_type" HeaderText="Type" SortExpression="contact_type" />
      <asp:BoundColumn DataField="primary_com" HeaderText="Primary Communication" />
      <asp:TemplateColumn HeaderText="Assign"><ItemTemplate><asp:LinkButton ID="cmdAssign" runat="server" CommandName="cmdAssign" Text="Assign" /></ItemTemplate></asp:TemplateColumn>
    </Columns>
  </asp:DataGrid>
  <asp:HiddenField ID="hiddenContactId" runat="server" />
  <asp:HiddenField ID="HiddenchkStatus" runat="server" />
  <asp:HiddenField ID="HiddenAssign" runat="server" />
  <asp:HiddenField ID="LO" runat="server" />
</form>
</body>
</html>
