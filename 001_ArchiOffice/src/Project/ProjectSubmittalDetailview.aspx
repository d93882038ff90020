<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.ProjectSubmittalDetailview" %>
<%@ Register TagPrefix="ao" Namespace="ArchiOffice" Assembly="ArchiOffice" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>ProjectSubmittalDetailview</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script><style>.hide { display: none; }</style>
<script type="text/javascript">
  // A submittal clicked in the list is shown (its id, first column, then the page's bind button).
  document.addEventListener('click', function (e) {
    var row = e.target.closest('#gridSubmittals tr');
    if (!row || row.rowIndex == 0) return;
    document.getElementById('hdn_selected_subID').value = row.cells[0].textContent.trim();
    document.getElementById('btnBindData').click();
  });
  function SecurityStatus() { ShowSecurityMessage('Change the status of', 'Submittals'); }
  // The submittal deleted: the list that opened it shows the change, and this window closes.
  function _RefreshParent() {
    try { window.opener.location.href = window.opener.location.href; } catch (e) { }
    window.close();
  }
  // The form's links work again once the server has enabled its fields.
  function fp_restorelinks() {
    var links = document.querySelectorAll('a[disabled], a.aspNetDisabled');
    for (var i = 0; i < links.length; i++) { links[i].removeAttribute('disabled'); links[i].classList.remove('aspNetDisabled'); }
  }
  // A status the system recorded stays in the history; another one is deleted once confirmed.
  function check_issystemStatus() {
    var e = window.event, row = e.target.closest('tr'), sys = row && row.cells.length > 2 ? row.cells[2].textContent.trim() : '';
    if (sys == '1' || sys.toLowerCase() == 'true') { alert('This status was recorded by the system and cannot be deleted.'); e.preventDefault(); }
    else if (!confirm('Delete this status?')) e.preventDefault();
  }
</script></head>
<body>
<form id="TransactionDetailFrm" runat="server">
  <asp:ScriptManager ID="ScriptManager1" runat="server" />
  <asp:LinkButton ID="lnkNew" runat="server" Text="lnkNew" />
  <asp:LinkButton ID="LnkDel" runat="server" Text="LnkDel" />
  <a id="submittalListLink" href="../ListForms/SubmittalsList.aspx">Submittal list</a>
  <a id="submittalFindLink" href="../Search/SubmittalsSearch.aspx">Find submittals</a>
  <asp:LinkButton ID="lnkbtnassignproject" runat="server" Text="lnkbtnassignproject" />
  <asp:LinkButton ID="lnkbtnviewproject" runat="server" Text="lnkbtnviewproject" />
  <asp:TextBox ID="txtclcprojectnamefull" runat="server" />
  <asp:Label ID="Label1" runat="server" />
  <asp:LinkButton ID="lnkbtAssignContact" runat="server" Text="lnkbtAssignContact" />
  <ao:MonoDataGrid ID="gridContact" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundColumn DataField="submittal_contact_id" ItemStyle-CssClass="hide" HeaderStyle-CssClass="hide" />
      <asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="lnkDelete" runat="server" AlternateText="Delete" CommandName="Delete" /></ItemTemplate></asp:TemplateColumn>
      <asp:BoundColumn DataField="contact_name" HeaderText="Contact" />
      <asp:BoundColumn DataField="company_name" HeaderText="Company" />
    </Columns>
  </ao:MonoDataGrid>
  <asp:Label ID="Label2" runat="server" />
  <ao:MonoDataGrid ID="Gridhistory" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundColumn DataField="submittal_status_history_id" ItemStyle-CssClass="hide" HeaderStyle-CssClass="hide" />
      <asp:BoundColumn DataField="status_id" ItemStyle-CssClass="hide" HeaderStyle-CssClass="hide" />
      <asp:BoundColumn DataField="is_system" ItemStyle-CssClass="hide" HeaderStyle-CssClass="hide" />
      <asp:BoundColumn DataField="status" HeaderText="Status" />
      <asp:BoundColumn DataField="status_date" HeaderText="Date" />
      <asp:BoundColumn DataField="clc_user_name" HeaderText="By" />
      <asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="btnDelHistory" runat="server" AlternateText="Delete" CommandName="Delete" /></ItemTemplate></asp:TemplateColumn>
    </Columns>
  </ao:MonoDataGrid>
  <asp:Label ID="Label3" runat="server" />
  <ao:MonoDataGrid ID="gridSubmittals" runat="server" AutoGenerateColumns="true" />
  <asp:Label ID="Label4" runat="server" />
  <asp:LinkButton ID="lnkbtnAssignDoc" runat="server" Text="lnkbtnAssignDoc" />
  <ao:MonoDataGrid ID="gridDocs" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundColumn DataField="document_id" ItemStyle-CssClass="hide" HeaderStyle-CssClass="hide" />
      <asp:BoundColumn DataField="event_document_id" ItemStyle-CssClass="hide" HeaderStyle-CssClass="hide" />
      <asp:BoundColumn DataField="file_unc_path" ItemStyle-CssClass="hide" HeaderStyle-CssClass="hide" />
      <asp:TemplateColumn><ItemTemplate><asp:Image ID="lnkimg" runat="server" AlternateText="Open" ImageUrl='<%# Eval("clc_file_type_icon") %>' onclick="OpenDoc(this)" /><asp:Image ID="lnkEditDoc" runat="server" AlternateText="Edit" /><asp:ImageButton ID="cmd_deleteDoc" runat="server" AlternateText="Delete" CommandName="Delete" /></ItemTemplate></asp:TemplateColumn>
      <asp:BoundColumn DataField="Title" HeaderText="Title" />
      <asp:BoundColumn DataField="Description" HeaderText="Description" />
      <asp:BoundColumn DataField="Date" HeaderText="Date" />
      <asp:BoundColumn DataField="clc_file_type" HeaderText="Type" />
      <asp:BoundColumn DataField="clc_user_name" HeaderText="By" />
    </Columns>
  </ao:MonoDataGrid>
  <asp:Label ID="Label5" runat="server" />
  <asp:TextBox ID="txtCreatedDate" runat="server" />
  <asp:Label ID="Label6" runat="server" />
  <asp:TextBox ID="txtCreateTime" runat="server" />
  <asp:Label ID="Label7" runat="server" />
  <asp:TextBox ID="txtSbmittalno" runat="server" />
  <asp:Label ID="Label8" runat="server" />
  <asp:DropDownList ID="ddlType" runat="server" />
  <asp:Label ID="Label9" runat="server" />
  <asp:DropDownList ID="ddlStatus" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label10" runat="server" />
  <asp:TextBox ID="txtdescription" runat="server" />
  <asp:Label ID="Label11" runat="server" />
  <asp:TextBox ID="txtCSICode" runat="server" />
  <asp:Label ID="Label12" runat="server" />
  <asp:TextBox ID="txtCSIName" runat="server" />
  <asp:Label ID="Label13" runat="server" />
  <asp:TextBox ID="txtColorSel" runat="server" />
  <asp:Label ID="Label14" runat="server" />
  <asp:TextBox ID="txtMatSel" runat="server" />
  <asp:LinkButton ID="lnkreceived" runat="server" Text="lnkreceived" />
  <asp:TextBox ID="txtReceived" runat="server" />
  <asp:TextBox ID="txtReturned" runat="server" />
  <asp:TextBox ID="txtReferred" runat="server" />
  <asp:TextBox ID="txtReturnedGC" runat="server" />
  <asp:Label ID="Label15" runat="server" />
  <asp:TextBox ID="txtCopyReceived" runat="server" />
  <asp:TextBox ID="txtCopyReturned" runat="server" />
  <asp:TextBox ID="txtCopyReferred" runat="server" />
  <asp:TextBox ID="txtCopyGC" runat="server" />
  <asp:LinkButton ID="lnkCreateToDo" runat="server" Text="lnkCreateToDo" />
  <asp:LinkButton ID="lnkViewToDo" runat="server" Text="lnkViewToDo" />
  <asp:CheckBox ID="chkToDo" runat="server" />
  <asp:Label ID="Label16" runat="server" />
  <asp:TextBox ID="txtPlanned" runat="server" />
  <asp:Label ID="Label17" runat="server" />
  <asp:DropDownList ID="ddlSubmittedby" runat="server" />
  <asp:Label ID="Label18" runat="server" />
  <asp:DropDownList ID="ddlResponsibleuser" runat="server" />
  <asp:Label ID="Label19" runat="server" />
  <asp:TextBox ID="txtReferredto" runat="server" />
  <asp:Label ID="Label20" runat="server" />
  <asp:TextBox ID="txtComments" runat="server" />
  <asp:Button ID="btnBindData" runat="server" Text="btnBindData" />
  <asp:Button ID="donBtn" runat="server" Text="donBtn" />
  <asp:DropDownList ID="ddlprojectContact" runat="server" />
  <asp:Button ID="btnContactSearch" runat="server" Text="btnContactSearch" />
  <asp:Button ID="btnAddAllContact" runat="server" Text="btnAddAllContact" />
  <asp:Button ID="btnAddContact" runat="server" Text="btnAddContact" OnClientClick="document.getElementById('hdn_contact').value = document.getElementById('ddlprojectContact').value;" />
  <asp:HiddenField ID="HiddenCSICode" runat="server" />
  <asp:HiddenField ID="HiddenCSIName" runat="server" />
  <asp:HiddenField ID="hdn_contact" runat="server" />
  <asp:HiddenField ID="hdn_selected_subID" runat="server" />
  <asp:HiddenField ID="hdnCurrentDate" runat="server" />
  <asp:HiddenField ID="hdnsecurity" runat="server" />
  <asp:HiddenField ID="hdnStoreDocPath" runat="server" />
  <asp:HiddenField ID="hdndisablelink" runat="server" />
  <asp:HiddenField ID="hdnModule" runat="server" />
  <asp:HiddenField ID="hdnDelSubmittal" runat="server" />
  <asp:HiddenField ID="hdnDelSubmittalall" runat="server" />
  <asp:HiddenField ID="hdnAOMode" runat="server" />
</form>
<script type="text/javascript">
  // A document's file icon: its file (the row's path) is downloaded.
  function OpenDoc(icon) {
    document.getElementById('hdnStoreDocPath').value = icon.closest('tr').cells[2].textContent.trim();
    __doPostBack('OpenDoc', '');
  }
</script>
</body>
</html>
