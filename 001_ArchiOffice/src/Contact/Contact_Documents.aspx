<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.contact_documents" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>contact_documents</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script>
<style>.hide { display: none; }</style>
<script type="text/javascript">
  // The delete image of a row: keeps the document id for the Remove link / Remove link and file buttons.
  function BtnCallType(id) { document.getElementById('hdnDocumentId').value = id; }
  // A row's file icon: the document's file (the row's path) is downloaded.
  function OpenDoc(icon) {
    document.getElementById('hdnStoreDocPath').value = icon.closest('tr').cells[1].textContent.trim();
    __doPostBack('OpenDoc', '');
  }
  // The new document window, once it has made the document, has the list read again.
  function refreshWindowFromChild() { __doPostBack('ReBindGrid', ''); }
</script>
</head>
<body>
<form id="form1" runat="server">
  <asp:Panel ID="pnlactionstrip" runat="server" />
  <a href="#" onclick="window.open('../DocumentManagement/NewContactDocument.aspx', 'NewDocument', 'height=700,width=900,scrollbars=1,resizable=1'); return false;">New document</a>
  <asp:Label ID="lblNamedocumenttype0" runat="server" />
  <asp:DropDownList ID="DDType" runat="server" AutoPostBack="true" />
  <asp:Label ID="lblNameproj" runat="server" />
  <asp:DropDownList ID="DDproj" runat="server" AutoPostBack="true" />
  <asp:Label ID="lblNamecreatedby" runat="server" />
  <asp:DropDownList ID="ddcreatedby" runat="server" AutoPostBack="true" />
  <asp:DataGrid ID="gridDocument" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowSorting="true">
    <Columns>
      <asp:BoundColumn DataField="document_id" ItemStyle-CssClass="hide" HeaderStyle-CssClass="hide" />
      <asp:BoundColumn DataField="file_unc_path" ItemStyle-CssClass="hide" HeaderStyle-CssClass="hide" />
      <asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="lnkimg" runat="server" AlternateText="Open" ImageUrl='<%# Eval("clc_file_type_icon") %>' OnClientClick="OpenDoc(this); return false;" /><asp:ImageButton ID="lnkEditDoc" runat="server" AlternateText="Edit" /><asp:ImageButton ID="cmd_deleteDoc" runat="server" AlternateText="Delete" /><asp:HiddenField ID="doctype" runat="server" Value='<%# Eval("clc_file_type") %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:BoundColumn DataField="title" HeaderText="Title" SortExpression="title" />
      <asp:BoundColumn DataField="description" HeaderText="Description" SortExpression="description" />
      <asp:BoundColumn DataField="c_date" HeaderText="Date" SortExpression="c_date" />
      <asp:BoundColumn DataField="clc_file_type" HeaderText="Type" SortExpression="clc_file_type" />
      <asp:BoundColumn DataField="clc_project_number" HeaderText="Project #" SortExpression="clc_project_number" />
      <asp:BoundColumn DataField="clc_project_name" HeaderText="Project Name" SortExpression="clc_project_name" />
      <asp:BoundColumn DataField="clc_user_name" HeaderText="By" SortExpression="clc_user_name" />
    </Columns>
  </asp:DataGrid>
  <asp:Panel ID="PanelDeletedocumentAlert" runat="server" />
  <asp:Label ID="lblTextDesc" runat="server" />
  <asp:Button ID="cmdPnlDeletedocumentcancel" runat="server" Text="cmdPnlDeletedocumentcancel" />
  <asp:Button ID="cmdPnlDeletedocumentlink" runat="server" Text="cmdPnlDeletedocumentlink" />
  <asp:Button ID="cmdDeletedocumentboth" runat="server" Text="cmdDeletedocumentboth" />
  <asp:Image ID="Image1" runat="server" />
  <asp:Image ID="Image2" runat="server" />
  <asp:Button ID="btnCancelDoc" runat="server" Text="btnCancelDoc" />
  <asp:Button ID="btnLinkDoc" runat="server" Text="Remove link" OnClientClick="__doPostBack('Link','');return false;" />
  <asp:Button ID="btnBothDoc" runat="server" Text="Remove link and file" OnClientClick="__doPostBack('Both','');return false;" />
  <asp:HiddenField ID="hdnDocumentId" runat="server" />
  <asp:HiddenField ID="hdnProjectId" runat="server" />
  <asp:HiddenField ID="hdnStoreDocPath" runat="server" />
</form>
</body>
</html>
