<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.ProjectDrawingDetail" %>
<%@ Register TagPrefix="ao" Namespace="ArchiOffice" Assembly="ArchiOffice" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>ProjectDrawingDetail</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script><style>.hide { display: none; }</style></head>
<body>
<form id="form1" runat="server">
  <asp:ScriptManager ID="ScriptManager1" runat="server" />
  <div id="divright" runat="server"></div>
  <asp:LinkButton ID="lnlkAssingProject" runat="server" Text="lnlkAssingProject" />
  <asp:LinkButton ID="lnkbtnviewproject" runat="server" Text="lnkbtnviewproject" />
  <asp:TextBox ID="txtclcprojectnamefull" runat="server" />
  <asp:Label ID="Label1" runat="server" />
  <ao:MonoDataGrid ID="gridContact" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundColumn DataField="drawing_contact_id" ItemStyle-CssClass="hide" HeaderStyle-CssClass="hide" />
      <asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="lnkDelete" runat="server" AlternateText="Delete" CommandName="Delete" /></ItemTemplate></asp:TemplateColumn>
      <asp:BoundColumn DataField="contact_name" HeaderText="Contact" />
      <asp:BoundColumn DataField="company_name" HeaderText="Company" />
    </Columns>
  </ao:MonoDataGrid>
  <asp:Label ID="Label5" runat="server" />
  <asp:TextBox ID="txtCreatedDate" runat="server" />
  <asp:Label ID="Label6" runat="server" />
  <asp:TextBox ID="txtCreateTime" runat="server" />
  <asp:Label ID="Label2" runat="server" />
  <asp:TextBox ID="txtDateIssued" runat="server" />
  <asp:Label ID="Label8" runat="server" />
  <asp:DropDownList ID="ddlStatus" runat="server" />
  <asp:Label ID="Label3" runat="server" />
  <asp:TextBox ID="txtDrawingNo" runat="server" />
  <asp:Label ID="Label12" runat="server" />
  <asp:TextBox ID="txtLatestRevision" runat="server" />
  <asp:Label ID="Label13" runat="server" />
  <asp:TextBox ID="txtDrawingTitle" runat="server" />
  <asp:Label ID="Label20" runat="server" />
  <asp:TextBox ID="txtComments" runat="server" />
  <asp:Label ID="Label4" runat="server" />
  <asp:LinkButton ID="lnkbtnAssignDocs" runat="server" Text="lnkbtnAssignDocs" />
  <ao:MonoDataGrid ID="gridDocs" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundColumn DataField="document_id" ItemStyle-CssClass="hide" HeaderStyle-CssClass="hide" />
      <asp:BoundColumn DataField="drawing_document_id" ItemStyle-CssClass="hide" HeaderStyle-CssClass="hide" />
      <asp:BoundColumn DataField="file_unc_path" ItemStyle-CssClass="hide" HeaderStyle-CssClass="hide" />
      <asp:TemplateColumn><ItemTemplate><asp:Image ID="lnkimg" runat="server" AlternateText="Open" ImageUrl='<%# Eval("clc_file_type_icon") %>' onclick="OpenDoc(this)" /><asp:Image ID="lnkEditDoc" runat="server" AlternateText="Edit" /><asp:ImageButton ID="cmd_deleteDoc" runat="server" AlternateText="Delete" CommandName="Delete" /></ItemTemplate></asp:TemplateColumn>
      <asp:BoundColumn DataField="Title" HeaderText="Title" />
      <asp:BoundColumn DataField="description" HeaderText="Description" />
      <asp:BoundColumn DataField="Date" HeaderText="Date" />
      <asp:BoundColumn DataField="clc_file_type" HeaderText="Type" />
      <asp:BoundColumn DataField="clc_user_name" HeaderText="By" />
    </Columns>
  </ao:MonoDataGrid>
  <asp:Button ID="donBtn" runat="server" Text="donBtn" />
  <asp:DropDownList ID="ddlprojectContact" runat="server" />
  <asp:Button ID="btnContactSearch" runat="server" Text="btnContactSearch" />
  <asp:Button ID="btnAddAllContact" runat="server" Text="btnAddAllContact" />
  <asp:Button ID="btnAddContact" runat="server" Text="btnAddContact" OnClientClick="document.getElementById('hdn_contact').value = document.getElementById('ddlprojectContact').value;" />
  <asp:HiddenField ID="hdndrawingID" runat="server" />
  <asp:HiddenField ID="hdn_contact" runat="server" />
  <asp:HiddenField ID="hdnAssignDrawingContact" runat="server" />
  <asp:HiddenField ID="hdnAssignDrawingDocuments" runat="server" />
  <asp:HiddenField ID="hdnStoreDocPath" runat="server" />
  <asp:HiddenField ID="hdnEditSecurity" runat="server" />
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
