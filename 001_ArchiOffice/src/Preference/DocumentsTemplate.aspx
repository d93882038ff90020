<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.DocumentsTemplate" %>
<%@ Register TagPrefix="ao" Namespace="ArchiOffice" Assembly="ArchiOffice" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>DocumentsTemplate</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script><style>.hide { display: none; }</style><script type="text/javascript">
  // A new folder (at the top, or under the selected one) is named by the folder box.
  // The file picker uploads a template into the selected folder, or (Attach File) replaces the selected template's file.
  var fpUploadTarget = 'Attach_Document';
  function fpAttachFile() { fpUploadTarget = 'AttachFile'; document.getElementById('dlgFileUpload').click(); return false; }
  // The template picked in the tree is kept (hdnSelnode: its link's id) and shown picked again after a save.
  document.addEventListener('click', function (e) {
    var link = e.target.closest('#tvTemplate a[id$=_txt]');
    if (link) document.getElementById('hdnSelnode').value = link.id;
  }, true);
  // The kind of document a template creates: its type's icon is shown.
  document.addEventListener('change', function (e) {
    if (e.target.id != 'ddCreate') return;
    var x = new XMLHttpRequest();
    x.open('POST', '../ProjectAjax.ashx?PrefTypeFunction=ChangePrefTypeImage', true);
    x.setRequestHeader('Content-Type', 'application/x-www-form-urlencoded');
    x.onload = function () { document.getElementById('ImgType').src = x.responseText; };
    x.send('prefTypeId=' + encodeURIComponent(e.target.value));
  });
  function ApplyCssSelectNode(id) {
    var link = document.getElementById(id);
    if (link) link.style.backgroundColor = '#c8d8f0';
  }
  function fpNewFolder() { var n = document.getElementById('txtFolder').value; if (n == '') { alert('Enter a folder name'); return false; } document.getElementById('hdnNewFolder').value = n; return true; }
</script></head>
<body>
<form id="form1" runat="server">
  <div id="divMessage"></div>
  <asp:ScriptManager ID="ScriptManagerStartup" runat="server" />
  <asp:Label ID="l1" runat="server" />
  <asp:Label ID="lblMissingDoc" runat="server" />
  <asp:TextBox ID="txtHiddenField" runat="server" />
  <asp:Label ID="Label1" runat="server" />
  <asp:LinkButton ID="lnkSaveAllTemplates" runat="server" Text="lnkSaveAllTemplates" />
  <asp:ImageButton ID="cmdAddRoot" runat="server" AlternateText="cmdAddRoot" OnClientClick="return fpNewFolder();" />
  <asp:ImageButton ID="cmdAddChild" runat="server" AlternateText="cmdAddChild" OnClientClick="return fpNewFolder();" />
  <asp:TreeView ID="tvTemplate" runat="server" />
  <asp:Label ID="lblJobCode" runat="server" />
  <asp:ImageButton ID="cmdSaveAs" runat="server" AlternateText="cmdSaveAs" />
  <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
  <asp:ImageButton ID="cmdDelete" runat="server" AlternateText="cmdDelete" />
  <asp:LinkButton ID="lnkDelete" runat="server" Text="lnkDelete" />
  <asp:ImageButton ID="cmdLoadDefaults" runat="server" AlternateText="cmdLoadDefaults" />
  <asp:Panel ID="pnlInvoices" runat="server" />
  <asp:TextBox ID="txtTitle3" runat="server" />
  <asp:Label ID="Label2" runat="server" />
  <asp:Panel ID="pnlInvoicesLower" runat="server" />
  <asp:Label ID="Label3" runat="server" />
  <asp:Label ID="Label4" runat="server" />
  <asp:TextBox ID="txtInvDescription" runat="server" />
  <asp:ImageButton ID="imgAddInvoice" runat="server" AlternateText="imgAddInvoice" />
  <ao:MonoDataGrid ID="gridInvoices" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundColumn DataField="report_file_id"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
      <asp:TemplateColumn><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:TemplateColumn>
      <asp:TemplateColumn><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:TemplateColumn>
      <asp:TemplateColumn><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Caller"><ItemTemplate><asp:CheckBox ID="chkIsCaller" runat="server" Checked='<%# Eval("is_caller").ToString() == "1" || Eval("is_caller").ToString() == "True" %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:ButtonColumn CommandName="Delete" Text="Delete" />
      <asp:BoundColumn DataField="is_system_file"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
      <asp:BoundColumn DataField="report_file_join_id"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
      <asp:ButtonColumn CommandName="Update" Text="Update" />
    </Columns>
  </ao:MonoDataGrid>
  <asp:Panel ID="pnlTopControls" runat="server" />
  <asp:TextBox ID="txtTitle" runat="server" />
  <asp:Label ID="lblTitle" runat="server" />
  <asp:TextBox ID="txtTemplate" runat="server" />
  <asp:Label ID="lblTemplate" runat="server" />
  <asp:CheckBox ID="chkAddToNewProjects" runat="server" />
  <div id="divDetails" runat="server"></div>
  <asp:TextBox ID="txtTitle2" runat="server" />
  <asp:Label ID="Label5" runat="server" />
  <asp:Label ID="lblTemplate2" runat="server" />
  <asp:CheckBox ID="chkShowInQuickDoc" runat="server" />
  <asp:CheckBox ID="chkRequiresContactData" runat="server" />
  <asp:Label ID="lblFileName" runat="server" />
  <asp:TextBox ID="txtFileName" runat="server" />
  <asp:TextBox ID="txtTemplate2" runat="server" />
  <asp:Label ID="lblCreate" runat="server" />
  <asp:ImageButton ID="ImgType" runat="server" AlternateText="ImgType" />
  <asp:DropDownList ID="ddCreate" runat="server" />
  <asp:TextBox ID="txtDescription" runat="server" />
  <asp:Label ID="lblDescription" runat="server" />
  <asp:CheckBox ID="chkRequiresProjectData" runat="server" />
  <asp:CheckBox ID="chkUseSequenceNumber" runat="server" />
  <asp:CheckBox ID="chkRestrictUsers" runat="server" />
  <asp:CheckBox ID="chkUniqueForProject" runat="server" />
  <asp:CheckBox ID="chkRTFFieldSubstitution" runat="server" />
  <asp:Label ID="lblSize" runat="server" />
  <asp:TextBox ID="txtModifyDate" runat="server" />
  <asp:TextBox ID="txtSize" runat="server" />
  <asp:Label ID="lblDate" runat="server" />
  <asp:Label ID="lblFilePathMac" runat="server" />
  <asp:TextBox ID="txtFilePathMac" runat="server" />
  <asp:Label ID="lblFilePathPc" runat="server" />
  <asp:TextBox ID="txtFilePathPC" runat="server" />
  <asp:LinkButton ID="lnkAttachFile" runat="server" Text="lnkAttachFile" OnClientClick="return fpAttachFile();" />
  <asp:LinkButton ID="lnkClearFile" runat="server" Text="lnkClearFile" />
  <asp:LinkButton ID="lnkEditTemplate" runat="server" Text="lnkEditTemplate" />
  <asp:LinkButton ID="lnkTestFile" runat="server" Text="lnkTestFile" />
  <asp:Panel ID="pnlSeq" runat="server" />
  <asp:Label ID="Label6" runat="server" />
  <asp:TextBox ID="txtSequence" runat="server" />
  <asp:Panel ID="pnlDelete" runat="server" />
  <asp:Label ID="lblFileDelete" runat="server" />
  <asp:Label ID="lblFolderDelete" runat="server" />
  <asp:Button ID="btnFileLink" runat="server" Text="btnFileLink" />
  <asp:Button ID="btnLink" runat="server" Text="btnLink" />
  <asp:Button ID="btnCancel" runat="server" Text="btnCancel" />
  <asp:TextBox ID="txtFolder" runat="server" />
  <asp:Button ID="btnOk" runat="server" Text="btnOk" />
  <asp:Button ID="btnDlgCancel" runat="server" Text="btnDlgCancel" />
  <asp:FileUpload ID="dlgFileUpload" runat="server" onchange="__doPostBack(fpUploadTarget,'')" />
  <asp:Button ID="btnUploadCancel" runat="server" Text="btnUploadCancel" />
  <asp:HiddenField ID="hdnPrefDocID" runat="server" />
  <asp:HiddenField ID="hdnParentID" runat="server" />
  <asp:HiddenField ID="hdnMainParentID" runat="server" />
  <asp:HiddenField ID="hdnNewFolder" runat="server" />
  <asp:Button ID="btnUploadDoc" runat="server" Text="btnUploadDoc" OnClientClick="fpUploadTarget = 'Attach_Document'; document.getElementById('dlgFileUpload').click(); return false;" />
  <asp:HiddenField ID="hdnhasNode" runat="server" />
  <asp:HiddenField ID="hdnSelnode" runat="server" />
  <asp:HiddenField ID="hdnAttachFile" runat="server" />
  <asp:HiddenField ID="hdnTreeScrollPos" runat="server" />
  <asp:HiddenField ID="hdnBufferState" runat="server" />
</form>
</body>
</html>
