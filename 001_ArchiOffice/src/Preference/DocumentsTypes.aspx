<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.DocumentsTypes" %>
<%@ Register TagPrefix="ao" Namespace="ArchiOffice" Assembly="ArchiOffice" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>DocumentsTypes</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script><style>.hide { display: none; }</style><script type="text/javascript">
  // The file name prefix being edited (txtHiddenFilePrefix 1: projects', else contacts') takes the tag of the button.
  function fpAddPrefixTag(n) { var p = document.getElementById('txtHiddenFilePrefix').value == '1' ? 'txtProjectFilePrefix' : 'txtContactFilePrefix'; document.getElementById(p).value += '\x3c' + n + '\x3e'; return false; }
  function fpPickPrefix(which) { document.getElementById('txtHiddenFilePrefix').value = which; return false; }
  // A type's image opens the file picker for its icon.
  function fpPickIcon(id) { document.getElementById('hdnPrefDocTypeId').value = id; document.getElementById('dlgFileUpload').click(); }
</script></head>
<body>
<form id="form1" runat="server">
  <div id="divMessage"></div>
  <asp:ScriptManager ID="ScriptManagerStartup" runat="server" />
  <asp:Label ID="l1" runat="server" />
  <asp:Label ID="Label1" runat="server" />
  <asp:ImageButton ID="btnNew" runat="server" AlternateText="btnNew" />
  <div id="pnlTypePanel" runat="server"></div>
  <ao:MonoDataGrid ID="gridType" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundColumn DataField="pref_document_type_id"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
      <asp:BoundColumn DataField="clc_image_scaled"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
      <asp:TemplateColumn HeaderText=""><ItemTemplate><asp:Image ID="imgext" runat="server" onclick='<%# "fpPickIcon(\u0027" + Eval("pref_document_type_id") + "\u0027)" %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Type"><ItemTemplate><asp:TextBox ID="txtType" runat="server" Text='<%# Eval("ext_type") %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="PC"><ItemTemplate><asp:TextBox ID="txtExtensionsPC" runat="server" Text='<%# Eval("ext_pc") %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Mac"><ItemTemplate><asp:TextBox ID="txtExtensionsMAC" runat="server" Text='<%# Eval("ext_mac") %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:ButtonColumn CommandName="Delete" Text="Delete" />
      <asp:ButtonColumn CommandName="Update" Text="Update" />
    </Columns>
  </ao:MonoDataGrid>
  <asp:Button ID="btnUpdate" runat="server" Text="btnUpdate" />
  <asp:ImageButton ID="imageAddDocTypesRow" runat="server" AlternateText="imageAddDocTypesRow" OnClientClick="document.getElementById('hdnNewDocumentType').value = document.getElementById('txtDocumentType').value;" />
  <asp:TextBox ID="txtFolderPrefix" runat="server" />
  <asp:Label ID="lblProjectFolderPrefix" runat="server" />
  <asp:TextBox ID="txtSampleFolder" runat="server" />
  <asp:Label ID="lblSample" runat="server" />
  <asp:Label ID="lblCustomize" runat="server" />
  <asp:Label ID="lblName" runat="server" />
  <asp:ImageButton ID="cmdSaveAs" runat="server" AlternateText="cmdSaveAs" />
  <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
  <asp:Label ID="lbl1" runat="server" />
  <asp:Label ID="lblFormatTags" runat="server" />
  <asp:LinkButton ID="lnkProject" runat="server" Text="lnkProject" OnClientClick="return fpPickPrefix('1');" />
  <asp:LinkButton ID="lnkContact" runat="server" Text="lnkContact" OnClientClick="return fpPickPrefix('2');" />
  <asp:Label ID="lbl2" runat="server" />
  <asp:TextBox ID="txtSampleFile" runat="server" />
  <asp:Button ID="btn2" runat="server" Text="btn2" OnClientClick="return fpAddPrefixTag(2);" />
  <asp:Button ID="btn3" runat="server" Text="btn3" OnClientClick="return fpAddPrefixTag(3);" />
  <asp:Button ID="btn4" runat="server" Text="btn4" OnClientClick="return fpAddPrefixTag(4);" />
  <asp:Button ID="btn1" runat="server" Text="btn1" OnClientClick="return fpAddPrefixTag(1);" />
  <asp:Label ID="lblFormatTags2" runat="server" />
  <asp:Label ID="lblFormatTags3" runat="server" />
  <asp:Label ID="lblFormatTags4" runat="server" />
  <asp:Label ID="lblFormatTags1" runat="server" />
  <asp:Button ID="btnResettoDefaultFormat" runat="server" Text="btnResettoDefaultFormat" />
  <asp:ImageButton ID="btnDeleteFormat" runat="server" AlternateText="btnDeleteFormat" />
  <asp:Panel ID="pnlCon" runat="server" />
  <asp:Label ID="lblFilenamePrefixC" runat="server" />
  <asp:TextBox ID="txtContactFilePrefix" runat="server" />
  <asp:Panel ID="pnlProj" runat="server" />
  <asp:Label ID="lblFilenamePrefixP" runat="server" />
  <asp:TextBox ID="txtProjectFilePrefix" runat="server" />
  <asp:TextBox ID="txtDocumentType" runat="server" />
  <asp:Button ID="btnOk" runat="server" Text="btnOk" OnClientClick="__doPostBack('fp_AddNewType', document.getElementById('txtDocumentType').value); return false;" />
  <asp:Button ID="btnDlgCancel" runat="server" Text="btnDlgCancel" />
  <asp:HiddenField ID="hdnNewDocumentType" runat="server" />
  <asp:HiddenField ID="hdnPrefDocTypeId" runat="server" />
  <asp:HiddenField ID="hdnBufferState" runat="server" />
  <asp:FileUpload ID="dlgFileUpload" runat="server" onchange="__doPostBack('Attach_Document','')" />
  <asp:LinkButton ID="lnkRemoveMedia" runat="server" Text="lnkRemoveMedia" OnClientClick="__doPostBack('RemoveMedia',''); return false;" />
  <asp:Button ID="btnUploadCancel" runat="server" Text="btnUploadCancel" />
  <asp:TextBox ID="txtHiddenFilePrefix" runat="server" />
</form>
</body>
</html>
