<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.Project_Documents" %>
<%@ Register TagPrefix="ao" Namespace="ArchiOffice" Assembly="ArchiOffice" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Project Documents</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script><style>.hide { display: none; }</style></head>
<body>
<form id="form1" runat="server">
  <asp:ScriptManager ID="ScriptManager1" runat="server" />
  <asp:Image ID="imgDocColorInfo" runat="server" />
  <asp:LinkButton ID="lnkSaveNode" runat="server" Text="Save folder" />
  <asp:LinkButton ID="lnkSaveAll" runat="server" Text="Save all" />
  <asp:LinkButton ID="lnkbtnDeleteDocTemplate" runat="server" Text="lnkbtnDeleteDocTemplate" />
  <asp:LinkButton ID="cmdAddRoot" runat="server" Text="New folder" OnClientClick="var n = prompt('Folder name'); if (!n) return false; document.getElementById('hdnNewFolder').value = n;" />
  <asp:LinkButton ID="cmdAddChild" runat="server" Text="New subfolder" OnClientClick="var n = prompt('Folder name'); if (!n) return false; document.getElementById('hdnNewFolder').value = n;" />
  <a href="#" onclick="window.open('../DocumentManagement/NewContactDocument.aspx?Page=Project', 'NewDocument', 'height=700,width=900,scrollbars=1,resizable=1'); return false;">New document</a>
  <asp:LinkButton ID="lnkProjectFolder" runat="server" Text="lnkProjectFolder" />
  <asp:LinkButton ID="lnkOpenProjectFolder" runat="server" Text="lnkOpenProjectFolder" />
  <asp:LinkButton ID="lnkViewAll" runat="server" Text="lnkViewAll" />
  <asp:Panel ID="pnlMain" runat="server"></asp:Panel>
  <asp:TextBox ID="txtTitle" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label12" runat="server" />
  <asp:Label ID="Label8" runat="server" />
  <asp:Label ID="Label14" runat="server" />
  <asp:ImageButton ID="cmdFind" runat="server" AlternateText="cmdFind" />
  <asp:Label ID="Label15" runat="server" />
  <asp:TextBox ID="txtContains" runat="server" AutoPostBack="true" />
  <asp:DropDownList ID="ddlOperator" runat="server" AutoPostBack="true"><asp:ListItem>AND</asp:ListItem><asp:ListItem>OR</asp:ListItem></asp:DropDownList>
  <asp:TextBox ID="txtDocPath" runat="server" />
  <asp:TextBox ID="txtFolder" runat="server" />
  <asp:Button ID="btnOk" runat="server" Text="btnOk" />
  <asp:Button ID="btnDlgCancel" runat="server" Text="btnDlgCancel" />
  <asp:DropDownList ID="ddlDocTemplate" runat="server" />
  <asp:Button ID="btndocOk" runat="server" Text="btndocOk" />
  <asp:Button ID="btndocCancel" runat="server" Text="btndocCancel" />
  <asp:Image ID="Image1" runat="server" />
  <asp:Button ID="btnCancelDoc" runat="server" Text="btnCancelDoc" />
  <asp:Button ID="btnLinkDoc" runat="server" Text="Remove link" OnClientClick="__doPostBack('Link','');return false;" />
  <asp:Button ID="btnBothDoc" runat="server" Text="Remove link and file" OnClientClick="__doPostBack('Both','');return false;" />
  <asp:Image ID="Image2" runat="server" />
  <asp:Button ID="btnRedDocsCancel" runat="server" Text="btnRedDocsCancel" />
  <asp:Button ID="btnReddocDoc" runat="server" Text="Delete file" OnClientClick="__doPostBack('fp_deleteRedDocs', document.getElementById('hdnStoreDocPath').value);return false;" />
  <asp:Button ID="btnOkInfo" runat="server" Text="btnOkInfo" />
  <asp:TextBox ID="txtProjectFolder" runat="server" />
  <asp:ImageButton ID="btnSetProjectFolder" runat="server" AlternateText="btnSetProjectFolder" />
  <asp:Label ID="lblPathTip" runat="server" />
  <asp:Button ID="btnProjectFolderCancel" runat="server" Text="btnProjectFolderCancel" />
  <asp:Button ID="btnProjectFolderOk" runat="server" Text="btnProjectFolderOk" OnClientClick="document.getElementById('hdnProjectFolderPath').value = document.getElementById('txtProjectFolder').value;" />
  <asp:Button ID="btnMove" runat="server" Text="Move" OnClientClick="return fpMove();" />
  <asp:Button ID="btnCancel" runat="server" Text="btnCancel" />
  <textarea id="taSelecedRowsinfo" runat="server"></textarea>
  <asp:Image ID="Image3" runat="server" />
  <asp:Button ID="btnOrpCancel" runat="server" Text="btnOrpCancel" />
  <asp:Button ID="btnOrpOK" runat="server" Text="Delete orphans" OnClientClick="__doPostBack('fp_deleteOrpDocs','');return false;" />
  <asp:HiddenField ID="hdnNewFolder" runat="server" />
  <asp:HiddenField ID="hdnMainParentID" runat="server" />
  <asp:HiddenField ID="hdnStoreDocPath" runat="server" />
  <asp:HiddenField ID="hdn_PrefDocId" runat="server" />
  <asp:HiddenField ID="hdnhasNode" runat="server" />
  <asp:HiddenField ID="hdnProjectFolderPath" runat="server" />
  <asp:HiddenField ID="hdnNodePath" runat="server" />
  <asp:HiddenField ID="hdnIsrowSelected" runat="server" />
  <asp:HiddenField ID="hdnScrollPos" runat="server" />
  <asp:HiddenField ID="hdnGridScrollPos" runat="server" />
  <asp:HiddenField ID="hdnCreateFolder" runat="server" />
  <asp:HiddenField ID="hdnDeleteDoc" runat="server" />
  <asp:DropDownList ID="ddrowsel" runat="server" AutoPostBack="true"><asp:ListItem>15</asp:ListItem><asp:ListItem>25</asp:ListItem><asp:ListItem>50</asp:ListItem><asp:ListItem>100</asp:ListItem></asp:DropDownList>
  <asp:Label ID="lblUnsavedNode" runat="server" />
  <asp:TreeView ID="tvDocuments" runat="server" />
  <asp:CheckBox ID="chkUseFilter" runat="server" Text="Use filter" AutoPostBack="true" />
  <asp:CheckBox ID="chkShowAll" runat="server" Text="Show all" AutoPostBack="true" />
  <asp:DropDownList ID="ddlTypeFilter" runat="server" AutoPostBack="true" />
  <ao:MonoDataGrid ID="grid" runat="server" AutoGenerateColumns="false" AllowSorting="true" AllowCustomPaging="false">
    <Columns>
      <asp:BoundColumn DataField="document_id"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
      <asp:BoundColumn DataField="file_unc_path"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
      <asp:TemplateColumn><ItemTemplate><asp:Image ID="imgIcon" runat="server" ImageUrl='<%# Eval("clc_file_type_icon") %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Title" SortExpression="Title"><ItemTemplate><asp:Label ID="lblFileTitle" runat="server" Text='<%# Eval("Title") %>' /><asp:HiddenField ID="hdnfileTitle" runat="server" Value='<%# Eval("Title") %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:BoundColumn DataField="Description" HeaderText="Description" SortExpression="Description" />
      <asp:TemplateColumn HeaderText="Type" SortExpression="clc_file_type"><ItemTemplate><asp:Label ID="lblType" runat="server" Text='<%# Eval("clc_file_type") %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Date" SortExpression="document_date"><ItemTemplate><asp:Label ID="lbldocdate" runat="server" Text='<%# Eval("document_date") %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:BoundColumn DataField="clc_user_name" HeaderText="By" SortExpression="clc_user_name" />
      <asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="lnkEditDoc" runat="server" AlternateText="Info" /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="cmd_deleteDoc" runat="server" AlternateText="Delete" /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn><ItemTemplate><input type="checkbox" id="chkSelect" runat="server" onclick="fpSetSelectedRows();" /></ItemTemplate></asp:TemplateColumn>
    </Columns>
  </ao:MonoDataGrid>
  <asp:HiddenField ID="hdnParentID" runat="server" />
  <asp:HiddenField ID="hdnDocPath" runat="server" />
  <asp:HiddenField ID="hdnDocumentId" runat="server" />
  <asp:HiddenField ID="hdnSelectedMoveFolder" runat="server" />
  <script>
    // A folder picked in the tree shows its documents (the page reloads its grid for that node).
    function BtnCallType(id) { document.getElementById('hdnDocumentId').value = id; }
    function deleteReddocsAlert(path) { document.getElementById('hdnStoreDocPath').value = path; }
    // The documents ticked in the grid, as the move reads them: path*document id, joined by ^.
    function fpSetSelectedRows() {
      var rows = document.getElementById('grid').rows, picked = [];
      for (var i = 1; i < rows.length; i++) {
        var box = rows[i].querySelector('input[type=checkbox][id*=chkSelect]');
        if (box && box.checked) picked.push(rows[i].cells[1].textContent.trim() + '*' + rows[i].cells[0].textContent.trim());
      }
      document.getElementById('taSelecedRowsinfo').value = picked.join('^');
      document.getElementById('hdnIsrowSelected').value = picked.length ? 'true' : 'false';
    }
    // Move: with documents ticked, the next folder clicked in the tree is where they go.
    var fpMoving = false;
    function fpMove() {
      if (document.getElementById('hdnIsrowSelected').value != 'true') { __doPostBack('MoveFolder', ''); return false; }
      fpMoving = true;
      alert('Click the folder to move the ticked documents to.');
      return false;
    }
    // A tree node's folder names below the root, from its id (tvDocuments_0_1_2_txt).
    function fpNodeNames(link) {
      var ids = link.id.replace(/^tvDocuments_|_txt$/g, '').split('_'), names = [];
      for (var i = 2; i <= ids.length; i++) names.push(document.getElementById('tvDocuments_' + ids.slice(0, i).join('_') + '_txt').textContent);
      return names;
    }
    // The folder clicked while moving: its path (the project's folder, then the tree's folder names; the code
    // splits its parts at *|*) goes in hdnNodePath and the move is posted.
    document.addEventListener('click', function (e) {
      var link = e.target.closest('#tvDocuments a[id$=_txt]');
      if (!fpMoving || !link) return;
      e.preventDefault();
      fpMoving = false;
      // The project's folder: a ticked document's folder less the tree folders it sits in.
      var parts = document.getElementById('taSelecedRowsinfo').value.split('^')[0].split('*')[0].split('\\'), root = parts.length - 1;
      var folders = document.querySelectorAll('#tvDocuments a[id$=_txt]');
      for (var i = 0; i < folders.length; i++) {
        var names = fpNodeNames(folders[i]);
        if (names.length && parts.slice(parts.length - 1 - names.length, parts.length - 1).join('\\') == names.join('\\'))
          root = Math.min(root, parts.length - 1 - names.length);
      }
      document.getElementById('hdnNodePath').value = parts.slice(0, root).concat(fpNodeNames(link)).join('*|*');
      __doPostBack('MoveDoc', '');
    }, true);
  </script>
</form>
</body>
</html>
