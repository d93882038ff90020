<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.DocumentList" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Documents</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script><style>.hide { display: none; }</style></head>
<body>
<form id="form1" runat="server">
  <asp:ScriptManager ID="ScriptManager1" runat="server" />
  <asp:TextBox ID="txtFind" runat="server" />
  <asp:ImageButton ID="cmdFind" runat="server" AlternateText="Find" />
  <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
  <asp:LinkButton ID="lnk_return" runat="server" Text="Return" />
  <asp:LinkButton ID="lnkbtnFindAll" runat="server" Text="Find All" />
  <asp:LinkButton ID="updateAllThumbnails" runat="server" Text="Update thumbnails" />
  <asp:LinkButton ID="lnkPrintDocumentlist" runat="server" Text="Print list" />
  <a href="../DocumentManagement/NewContactDocument.aspx">New document</a>
  <a href="../Search/DocumentsSearch.aspx">Find</a>
  <a href="../DocumentManagement/Finddocuments.aspx">Find documents</a>
  <asp:GridView ID="grdDocus" runat="server" AutoGenerateColumns="false" AllowPaging="true" PageSize="15" AllowSorting="true">
    <Columns>
      <asp:TemplateField><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /><ItemTemplate><asp:Label ID="lblDocId" runat="server" Text='<%# Eval("document_id") %>' /><asp:Label ID="lblFileUncPath" runat="server" Text='<%# Eval("file_unc_path") %>' /></ItemTemplate></asp:TemplateField>
      <asp:TemplateField><ItemTemplate><asp:Image ID="imgIcon" runat="server" ImageUrl='<%# Eval("clc_file_type_icon") %>' /></ItemTemplate></asp:TemplateField>
      <asp:BoundField DataField="Title" HeaderText="Title" SortExpression="Title" />
      <asp:BoundField DataField="Description" HeaderText="Description" SortExpression="Description" />
      <asp:BoundField DataField="project_number" HeaderText="Project #" SortExpression="project_number" />
      <asp:BoundField DataField="project_name" HeaderText="Project Name" SortExpression="project_name" />
      <asp:TemplateField HeaderText="Type" SortExpression="clc_file_type"><ItemTemplate><asp:Label ID="lbl_file_type" runat="server" Text='<%# Eval("clc_file_type") %>' /></ItemTemplate></asp:TemplateField>
      <asp:BoundField DataField="document_date" HeaderText="Date" SortExpression="document_date" />
      <asp:BoundField DataField="clc_user_name" HeaderText="Created by" SortExpression="clc_user_name" />
      <asp:BoundField DataField="contact_name" HeaderText="Contact" SortExpression="contact_name" />
      <asp:TemplateField><ItemTemplate><asp:ImageButton ID="lnkEditDoc" runat="server" AlternateText="Info" OnClientClick="return false;" /></ItemTemplate></asp:TemplateField>
      <asp:TemplateField><ItemTemplate><asp:ImageButton ID="cmd_delete" runat="server" AlternateText="Delete" /></ItemTemplate></asp:TemplateField>
      <asp:TemplateField><ItemTemplate><asp:LinkButton ID="lnkAssign" runat="server" CommandName="cmdAssign" CommandArgument='<%# Eval("document_id") %>' Text="Assign" /></ItemTemplate></asp:TemplateField>
    </Columns>
  </asp:GridView>
  <div id="divDeleteDoc" style="display:none">
    <asp:Image ID="Image1" runat="server" />
    <asp:Button ID="btnCancelDoc" runat="server" Text="Cancel" OnClientClick="document.getElementById('divDeleteDoc').style.display='none';return false;" />
    <asp:Button ID="btnLinkDoc" runat="server" Text="Remove link" OnClientClick="__doPostBack('Link','');return false;" />
    <asp:Button ID="btnBothDoc" runat="server" Text="Remove link and file" OnClientClick="__doPostBack('Both','');return false;" />
  </div>
  <asp:HiddenField ID="HiddenAssign" runat="server" />
  <asp:HiddenField ID="hdnDocumentId" runat="server" />
  <asp:HiddenField ID="hdnLogTab" runat="server" />
  <script>
    // Delete asks whether to remove only the document's record or its file too.
    function BtnCallType(id) { document.getElementById('hdnDocumentId').value = id; document.getElementById('divDeleteDoc').style.display = ''; }
    function _openAssignedWindows(url) { if (url) window.location = url; }
  </script>
</form>
</body>
</html>
