<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.NewContactDocument" %>
<%@ Register TagPrefix="ao" Namespace="ArchiOffice" Assembly="ArchiOffice" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>New Document</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script><style>.hide { display: none; }</style></head>
<body>
<form id="form1" runat="server" enctype="multipart/form-data">
  <asp:ScriptManager ID="ScriptManager1" runat="server" />
  <asp:Label ID="lblDocIsUnsaved" runat="server" />
  <div id="panelquickdocs" runat="server"></div>
  <asp:TreeView ID="tv_quickdocs" runat="server" />
  <div id="panelalldocs" runat="server"></div>
  <asp:TreeView ID="tv" runat="server" />
  <asp:Panel ID="panelattach" runat="server"></asp:Panel>
  <asp:Panel ID="pnl_selectfolder" runat="server"></asp:Panel>
  <asp:RadioButtonList ID="rb_attachfolders" runat="server"><asp:ListItem Selected="True">Duplicate File</asp:ListItem><asp:ListItem>Move File</asp:ListItem><asp:ListItem>Duplicate Folder</asp:ListItem><asp:ListItem>Move Folder</asp:ListItem><asp:ListItem>Link File</asp:ListItem><asp:ListItem>Link Folder</asp:ListItem></asp:RadioButtonList>
  <asp:Image ID="imgAttachmentInfo" runat="server" />
  <asp:Panel ID="Pnl_selectsource" runat="server"></asp:Panel>
  <asp:Button ID="btn_view" runat="server" Text="btn_view" />
  <asp:Button ID="btnLanchDoc" runat="server" Text="btnLanchDoc" />
  <asp:TextBox ID="txt_pathdesc" runat="server" onchange="document.getElementById('hdnAttachmentDocPath').value = this.value;" />
  <asp:Panel ID="pnl_document_date_time" runat="server"></asp:Panel>
  <asp:RadioButtonList ID="rd_Dateoption" runat="server" onclick="document.getElementById('hdnDateoption').value = this.querySelector('input:checked').value;"><asp:ListItem Value="0">Today</asp:ListItem><asp:ListItem Value="1">File date</asp:ListItem></asp:RadioButtonList>
  <div id="projectdet" runat="server"></div>
  <asp:Panel ID="pnl_Assigned_Project" runat="server"></asp:Panel>
  <asp:TextBox ID="txt_Project_Number" runat="server" AutoPostBack="true" />
  <asp:TextBox ID="txt_Project_Name" runat="server" AutoPostBack="true" />
  <asp:Panel ID="Pnl_Assigned_Contacts" runat="server"></asp:Panel>
  <asp:LinkButton ID="lnkAddContact" runat="server" Text="lnkAddContact" />
  <ao:MonoDataGrid ID="grd_Contacts" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundColumn DataField="document_contact_id"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
      <asp:TemplateColumn HeaderText="Default"><ItemTemplate><asp:CheckBox ID="chkdefault" runat="server" Checked='<%# Eval("is_default_contact").ToString() == "1" %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:BoundColumn DataField="contact_name" HeaderText="Contact" />
      <asp:BoundColumn DataField="company_name" HeaderText="Company" />
      <asp:ButtonColumn CommandName="Delete" Text="Remove" />
    </Columns>
  </ao:MonoDataGrid>
  <asp:Panel ID="pnl_assigned_notebook" runat="server"></asp:Panel>
  <asp:TextBox ID="txt_assigned_notebook" runat="server" />
  <asp:Panel ID="pnl_title_date" runat="server"></asp:Panel>
  <asp:TextBox ID="txt_title" runat="server" />
  <asp:TextBox ID="txt_date" runat="server" />
  <asp:Label ID="lblSequenceNo" runat="server" />
  <asp:TextBox ID="txtSequenceNo" runat="server" />
  <asp:TextBox ID="txt_Description" runat="server" TextMode="MultiLine" />
  <asp:CheckBox ID="chk_Filter" runat="server" AutoPostBack="true" />
  <asp:TextBox ID="txt_filter_title" runat="server" />
  <asp:DropDownList ID="ddlOperator" runat="server"><asp:ListItem>AND</asp:ListItem><asp:ListItem>OR</asp:ListItem></asp:DropDownList>
  <asp:TextBox ID="txtContains" runat="server" />
  <asp:DropDownList ID="ddlTypeFilter" runat="server" />
  <asp:ImageButton ID="cmdFind" runat="server" AlternateText="cmdFind" />
  <asp:TextBox ID="txt_filter" runat="server" />
  <asp:Button ID="btn_create" runat="server" Text="Create" OnClientClick="return fp_CreateDoc();" />
  <asp:Button ID="btn_cancel" runat="server" Text="btn_cancel" />
  <asp:TreeView ID="tvProjectStructure" runat="server" />
  <asp:Button ID="btnOk" runat="server" Text="btnOk" />
  <asp:Button ID="btnCancel" runat="server" Text="btnCancel" />
  <asp:DropDownList ID="ddlprojectContact" runat="server" />
  <asp:Button ID="btnContactSearch" runat="server" Text="btnContactSearch" />
  <asp:Button ID="btnAddAllContact" runat="server" Text="btnAddAllContact" />
  <asp:Button ID="btnAddContact" runat="server" Text="btnAddContact" />
  <asp:Image ID="Image2" runat="server" />
  <asp:Button ID="btnOkInfo" runat="server" Text="btnOkInfo" />
  <asp:FileUpload ID="fileUploaddocument" runat="server" onchange="fp_AttachDocument();" />
  <asp:Button ID="Button1" runat="server" Text="Button1" />
  <asp:Button ID="btnNoDocExists" runat="server" Text="btnNoDocExists" />
  <asp:HiddenField ID="gettabname" runat="server" />
  <asp:HiddenField ID="hdnDocPath" runat="server" />
  <asp:HiddenField ID="hdnDocType" runat="server" />
  <asp:HiddenField ID="hdn_contact" runat="server" />
  <asp:HiddenField ID="Hidden_Project_Number" runat="server" />
  <asp:HiddenField ID="Hidden_Project_Name" runat="server" />
  <asp:HiddenField ID="hdnTabSelected" runat="server" />
  <asp:HiddenField ID="hdnIsGeneralFolder" runat="server" />
  <asp:HiddenField ID="hdnUnsaved" runat="server" />
  <asp:HiddenField ID="hdnRadioAttachType" runat="server" />
  <asp:HiddenField ID="hdnAttachmentDocPath" runat="server" />
  <asp:HiddenField ID="hdnFlagRequireData" runat="server" />
  <asp:HiddenField ID="hdnCallFrom" runat="server" />
  <asp:HiddenField ID="hdnIsAssignedContact" runat="server" />
  <asp:HiddenField ID="hdnChekDialogState" runat="server" />
  <asp:HiddenField ID="hdnDateoption" runat="server" />
  <asp:HiddenField ID="hdnNodePath" runat="server" />
  <asp:HiddenField ID="hdnLoadSelectedProjectStructure" runat="server" />
  <asp:HiddenField ID="hdnSelectedNodeParentId" runat="server" />
  <asp:HiddenField ID="hdnIsSystemDoc" runat="server" />
  <asp:HiddenField ID="hdnCheckUniqueDocforProject" runat="server" />
  <asp:HiddenField ID="hdnFileUncPath" runat="server" />
  <script>
    // A template picked in the quick or all documents list sets the kind of document made;
    // a folder picked in the project's folder tree is where it goes (separators sent as *|*).
    function fp_SetDocType(kind) { document.getElementById('hdnDocType').value = kind; }
    function fp_SetNodePath(path) { document.getElementById('hdnNodePath').value = encodeURIComponent(path).split('%5C').join('*|*'); }
    // The project's folder tree stays open after a postback while a folder is picked in it (and is shown again when Create
    // finds the root picked).
    function reOpenDocStructureDialog() {
      var tree = document.getElementById('tvProjectStructure');
      tree.style.display = '';
      tree.scrollIntoView();
    }
    function fp_showAlertIfNodocExists(kind) { alert(kind == 'NotPhysical' ? 'The template file does not exist.' : 'The template is not in the database.'); }
    function SelectOnlyOneCheckboxInGrid(id) { return true; }
    // The document just made is opened.
    function gf_LaunchDoc(path) { fp_LaunchDoc(path); }
    // A template picked in the quick documents or in all templates; a folder picked in the project's tree (its path is the node's tip).
    document.addEventListener('click', function (e) {
      var link = e.target.closest('a');
      if (!link) return;
      if (link.closest('#tv_quickdocs')) fp_SetDocType('QuickDocks');
      else if (link.closest('#tv')) fp_SetDocType('AllDocks');
      else if (link.closest('#tvProjectStructure')) fp_SetNodePath(link.title || '');
    }, true);
    // Create, for a contact (the page opened from the contact's Documents tab): the document is made in the contact's folder.
    function fp_CreateDoc() {
      if (!document.getElementById('hdn_contact').value) return true;
      document.getElementById('hdnCallFrom').value = 'Contact Document';
      __doPostBack('CreateContactDoc', '');
      return false;
    }
    // Attach: the picked file goes up to the project's _Temp folder first.
    function fp_AttachDocument() { fp_SetDocType('AttachTab'); __doPostBack('Attach_Document', ''); }
    // The project picked by number or by name: both hidden fields hold its id (as the code sets them for a
    // project page), since the folder tree, the project's contacts and the save read one or the other.
    function fp_PickProject(id) {
      document.getElementById('Hidden_Project_Number').value = id;
      document.getElementById('Hidden_Project_Name').value = id;
    }
    teTypeAhead('txt_Project_Number', fp_PickProject, 'ProjectNumber_ajax');
    teTypeAhead('txt_Project_Name', fp_PickProject, 'ProjectName_ajax');
  </script>
</form>
</body>
</html>
